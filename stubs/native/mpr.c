/* Native replacement (not Windows): the mpr function the product calls (NetworkHelper in ToolsAddin,
 * LicenseCommand and Licensing), built by build.sh into out/libmpr.so. There are no mapped Windows network drives
 * here: every local name answers ERROR_NOT_CONNECTED ("not a network drive"), so the callers keep
 * the path as it is. */
#define ERROR_NOT_CONNECTED 2250

int WNetGetConnectionA(const char *lpLocalName, char *lpRemoteName, int *lpnLength)
{
    (void)lpLocalName;
    if (lpRemoteName && lpnLength && *lpnLength > 0)
        lpRemoteName[0] = '\0';
    return ERROR_NOT_CONNECTED;
}

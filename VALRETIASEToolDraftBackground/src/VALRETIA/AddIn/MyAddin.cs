using System;
using SolidEdgeFramework_VALRETIA;

namespace VALRETIA.AddIn
{
    #region Tool SE AddIn
    /// <summary>
    /// Solid Edge AddIn class of my own
    /// </summary>
    public class SolidEdgeAddin {
    /// <summary>
    /// Reference to the given AddIn instance
    /// </summary>
    private SolidEdgeFramework_VALRETIA.AddIn _addInInstance ;
    /// <summary>
    /// Reference to the given solid edge application of the given AddIn instance
    /// </summary>
    private SolidEdgeFramework_VALRETIA.Application _application ;

        /// <summary>
        /// When the add-in is null, both references stay null and every version property then
        /// throws InvalidOperationException.
        /// </summary>
        public SolidEdgeAddin(SolidEdgeFramework_VALRETIA.AddIn SEAddin)
        {
            _addInInstance = SEAddin;
            if (SEAddin != null)
            {
                // The "as" cast leaves _application null if the add-in's Application is not of
                // this type, so no exception is raised here.
                _application = SEAddin.Application as SolidEdgeFramework_VALRETIA.Application;
            }
        }


        /// <summary>
        /// This constructor has no add-in instance, so AddIn, AddInEx, AddInEx2 and the EdgeBar
        /// properties all return null.
        /// </summary>
        public SolidEdgeAddin(SolidEdgeFramework_VALRETIA.Application SEApplication)
        {
            _addInInstance = null;
            _application = SEApplication;
        }

        /// <summary>
        /// <see cref="SolidEdgeFramework_VALRETIA.Application"/> reference
        /// </summary>
        public SolidEdgeFramework_VALRETIA.Application Application
        {
            get
            {
                return _application;
            }
        }


        /// <summary>
        /// Get the major value of the verify Solid Edge version
        /// </summary>
        public int SolidEdgeMainVersion
        {
            get
            {
                if (_application == null)
                {
                    throw new InvalidOperationException("Application is null.");
                }

                string[] values = _application.Version.Split(new char[] { '.' });
                try
                {
                    // A missing or non-numeric first part is caught below and reported as -1
                    // instead of an exception.
                    return int.Parse(values[0]);
                }
                catch
                {
                    return -1;
                }
            }
        }

        /// <summary>
        /// Get the maintenance value of the verify Solid Edge version
        /// </summary>
        public int SolidEdgeMaintenancePack
        {
            get
            {
                if (_application == null)
                {
                    throw new InvalidOperationException("Application is null.");
                }

                // The maintenance pack is the third dot-separated part, so a version with fewer
                // than three parts lands in the catch.
                string[] values = _application.Version.Split(new char[] { '.' });
                try
                {
                    return int.Parse(values[2]);
                }
                catch
                {
                    // -1 marks an unreadable maintenance pack, for a missing part and for a
                    // non-numeric one alike.
                    return -1;
                }
            }
        }

        /// <summary>
        /// <see cref="SolidEdgeFramework_VALRETIA.ISEAddIn"/> reference
        /// </summary>
        public SolidEdgeFramework_VALRETIA.ISEAddIn AddIn
        {
            get
            {
                // Each interface property is a plain "as" cast, so it is null whenever the add-in
                // instance lacks that interface.
                return _addInInstance as SolidEdgeFramework_VALRETIA.ISEAddIn;
            }
        }

        /// <summary>
        /// <see cref="SolidEdgeFramework_VALRETIA.ISEAddInEx"/> reference
        /// </summary>
        public SolidEdgeFramework_VALRETIA.ISEAddInEx AddInEx
        {
            get
            {
                return _addInInstance as SolidEdgeFramework_VALRETIA.ISEAddInEx;
            }
        }

        /// <summary>
        /// <see cref="SolidEdgeFramework_VALRETIA.ISEAddInEx2"/>
        /// </summary>
        public SolidEdgeFramework_VALRETIA.ISEAddInEx2 AddInEx2
        {
            get
            {
                return _addInInstance as SolidEdgeFramework_VALRETIA.ISEAddInEx2;
            }
        }

        /// <summary>
        /// <see cref="SolidEdgeFramework_VALRETIA.ISolidEdgeBar"/>
        /// </summary>
        public SolidEdgeFramework_VALRETIA.ISolidEdgeBar EdgeBar
        {
            get
            {
                return _addInInstance as SolidEdgeFramework_VALRETIA.ISolidEdgeBar;
            }
        }

        /// <summary>
        /// <see cref="SolidEdgeFramework_VALRETIA.ISolidEdgeBarEx"/>
        /// </summary>
        public SolidEdgeFramework_VALRETIA.ISolidEdgeBarEx EdgeBarEx
        {
            get
            {
                return _addInInstance as SolidEdgeFramework_VALRETIA.ISolidEdgeBarEx;
            }
        }

        /// <summary>
        /// <see cref="SolidEdgeFramework_VALRETIA.ISolidEdgeBarEx2"/>
        /// </summary>
        public SolidEdgeFramework_VALRETIA.ISolidEdgeBarEx2 EdgeBarEx2
        {
            get
            {
                return _addInInstance as SolidEdgeFramework_VALRETIA.ISolidEdgeBarEx2;
            }
        }
    }
    #endregion


    /// <summary>
    /// class for the logic of the add in
    /// </summary>
    public class MyAddin : SolidEdgeAddin
    {

        #region Konstruktor
        /// <summary>
        /// Only the add-in constructor is passed through, so this class always keeps the add-in
        /// reference when one is given.
        /// </summary>
        public MyAddin(SolidEdgeFramework_VALRETIA.AddIn SEAddin)
            : base(SEAddin)
        { }
        #endregion

    }
}

Option Explicit On

Imports VALRETIA.SolidEdge
Imports VALRETIA.SolidEdge.Basic
Imports SolidEdgeFramework_VALRETIA

''' <summary>
''' Reads and writes custom properties named "Prefix_Name_Suffix" in one document.
''' </summary>
Class PrefixedCustomProperties
    ''' <summary>
    ''' Pointer to model that should be read/modified
    ''' </summary>
    Private _doc As SolidEdgeDocument
    Public Property NamePrefix As String
    Public Property UseSuffix As Boolean = True

    Public Sub New(ByVal document As SolidEdgeDocument)
        _doc = document
        NamePrefix = ""
    End Sub

    ''' <summary>
    ''' Reads all custom property names of current model
    ''' </summary>
    ''' <returns></returns>
    Function GetCustomPropertyNames() As List(Of String)
        ' If Properties is not a PropertySets or has no "Custom" set, an empty list is
        ' returned.
        Dim psets As SolidEdgeFramework_VALRETIA.PropertySets = TryCast(_doc.Properties, SolidEdgeFramework_VALRETIA.PropertySets)
        Dim props As SolidEdgeFramework_VALRETIA.Properties = psets?.Item("Custom")

        Dim ret As New List(Of String)

        If props IsNot Nothing Then
            For Each prp As SolidEdgeFramework_VALRETIA.Property In props
                ' name starts with prefix and is longer than prefix
                If prp.Name.StartsWith(NamePrefix & "_") And prp.Name.Length > NamePrefix.Length Then
                    ' Drops the prefix and the one separator character after it; with prefix
                    ' "P", "P_Weight_S1" becomes "Weight_S1".
                    ret.Add(prp.Name.Substring(NamePrefix.Length + 1))
                End If
            Next
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Reads custom property names from current model for given suffix
    ''' </summary>
    ''' <param name="sheetName">Suffix section name</param>
    ''' <returns></returns>
    Public Function GetCustomPropertyNames(ByVal sheetName As String) As List(Of String)
        Dim ret As New List(Of String)

        Dim names As List(Of String) = GetCustomPropertyNames()

        For Each prop As String In names
            ' The last underscore separates the sheet suffix, so "Mass_Total_S2" gives name
            ' "Mass_Total" with suffix "S2".
            Dim at As Integer = prop.LastIndexOf("_"c)
            Dim name As String = ""
            ' A name without an underscore, or starting with one, gets an empty suffix.
            If at > 0 Then
                name = prop.Substring(at + 1)
            End If
            If name = sheetName Then
                ret.Add(If(at >= 0, prop.Substring(0, at), prop))
            End If
        Next

        Return ret
    End Function

    Public Function ReadProperty(propertyName As String, suffix As String) As String
        ' With an empty suffix or UseSuffix off the bare property name is used, without
        ' prefix. Otherwise prefix "P", name "Weight" and suffix "S1" give "P_Weight_S1",
        ' which GetCustomPropertyNames("S1") lists again as "Weight".
        If suffix = "" Or Not UseSuffix Then
            Return SEProperties.GetDocCustomProperty(_doc, propertyName)
        Else
            Return SEProperties.GetDocCustomProperty(_doc, String.Format("{0}_{1}_{2}", NamePrefix, propertyName, suffix))
        End If

    End Function

    Public Sub WriteProperty(propertyName As String, suffix As String, value As String)
        If suffix = "" Or Not UseSuffix Then
            SEProperties.SetDocCustomProperty(_doc, propertyName, value)
        Else
            SEProperties.SetDocCustomProperty(_doc, String.Format("{0}_{1}_{2}", NamePrefix, propertyName, suffix), value)
        End If
    End Sub

    ''' <summary>
    ''' This overload keeps the value as a double instead of text.
    ''' </summary>
    Public Sub WriteProperty(propertyName As String, suffix As String, value As Double)
        If suffix = "" Or Not UseSuffix Then
            SEProperties.SetDocCustomProperty(_doc, propertyName, value)
        Else
            SEProperties.SetDocCustomProperty(_doc, String.Format("{0}_{1}_{2}", NamePrefix, propertyName, suffix), value)
        End If
    End Sub

    ''' <summary>
    ''' Deletes by prefix and suffix only: "P" alone, the suffix alone when there is no prefix,
    ''' or "P_S1".
    ''' </summary>
    Public Sub DeleteProperty(suffix As String)
        If suffix = "" Then
            SEProperties.DeleteDocCustomProperty(_doc, NamePrefix)
        Else
            If NamePrefix = "" Then
                SEProperties.DeleteDocCustomProperty(_doc, suffix)
            Else
                SEProperties.DeleteDocCustomProperty(_doc, NamePrefix & "_" & suffix)
            End If
        End If
    End Sub

End Class

''' <summary>
''' Eine Prpertyzuweisung
''' </summary>
Class MappingElement
    ''' <summary>
    ''' Zuweisung von bis
    ''' </summary>
    ''' <remarks>
    ''' + Map von einer Eigenschaft auf die andere
    ''' + Mapwert (constWert) oder Variable
    ''' + Dateiname aus Abhängigkeit
    ''' </remarks>
    Enum ECompare
        ' Standard: keine Option: destProp immer aktualisieren
        NoCompare = 0
        ' nur ob KeyProp existiert
        CompareExists = 1
        ' vergleiche KeyProp mit KeyValue
        CompareConstant = 2
        ' vergleiche KeyProp mit KeyCompare
        CompareOtherProperty = 3
    End Enum

    ' In Mapping-Sektion
    ' [Mapping]
    ' Key [Collection] = Value
    Public KeyColl As String
    ' Key [Eigenschaft] = x
    ' abh. [Eigenschaft] = x
    Public KeyProp As String
    ' Key [Eigenschaft] = Konstante
    ' abh. [Eigenschaft] = x
    Public KeyValue As String
    ' Key [Relation] = Eigenschaft
    ' Vergleich mit Eigenschaft
    ' abh. [Eigenschaft] = x aenderung
    Public KeyCompareColl As String
    Public KeyCompareProp As String
    ' Was machen wir?
    Public CompareMode As ECompare = ECompare.CompareExists

    '       relation [collection] = negate condition (optional)
    '       dest [DestCollection] = [DestProperty];[DestType]
    '       wird ausgeführt wenn: key value stimmt.
    Public NegateCondition As Boolean = False
    Public NoDialogWhenKeyFound As Boolean

    ' Ergebnis, innerhalb der [Mapping]-Sektion
    ' dest [dest Collection]  = [datty]; es wird in bestimmter Reihefolge in das PartFastener oder SheetMetalFastener oder Gussfastener eingetragen: [dest Eigenschaft] = value
    Public DestColl As String
    ' dest [dest Eigenschaft] = value der key
    Public DestProp As String
    ' Set the Datatype from the Property (default is string)
    Public DestType As String = "string"
    Public PropFieldIndex As Int32
    Public Mapping As String
End Class


''' <summary>
''' Liste aller Properties, die intern benötigt werden
''' </summary>
Class PropertiesIntern
    Implements System.Collections.IEnumerable


    ''' <summary>
    ''' Keys come from PropertyElement.Key, so lookups ignore case, and enumeration follows key
    ''' order.
    ''' </summary>
    Dim _PropertiesList As SortedList(Of String, PropertyElement)

    ' Hier wird von der Logik festgelegt, ob es syncon oder syncoff geben kann
    Dim _GlobalConfig As MyProgramOptions

    ''' <summary>
    ''' Private so that every instance gets the options used for material handling.
    ''' </summary>
    Private Sub New()
    End Sub

    Public Sub New(ByVal globalConfig As MyProgramOptions)
        _GlobalConfig = globalConfig
        _PropertiesList = New SortedList(Of String, PropertyElement)
    End Sub


    ''' <summary>
    ''' Löscht alle Properties intern
    ''' </summary>
    Public Sub Clear()
        For Each item As PropertyElement In _PropertiesList.Values
            item = Nothing
        Next
        _PropertiesList.Clear()
    End Sub

    ''' <summary>
    ''' Setzt den Wert eines Properties 
    ''' </summary>
    ''' <param name="sCollection">Collection Name</param>
    ''' <param name="sPropertyName">PropertyName</param>
    ''' <param name="sValue">Wert Value</param>
    Public Sub SetPropertyValue(sCollection As String, sPropertyName As String _
        , sValue As String)
        Dim propKey As String = PropertyElement.Key(sCollection, sPropertyName)
        ' Only keys already read are updated; unknown keys are ignored and nothing is written
        ' to a document.
        If _PropertiesList.ContainsKey(propKey) Then
            _PropertiesList(propKey).Value = sValue
        End If
    End Sub

    ''' <summary>
    ''' Liest ein Dokumentenproperty aus
    ''' </summary>
    ''' <param name="oDocument">Öffnen Dokument</param>
    ''' <param name="sCollection">Collection Name</param>
    ''' <param name="sPropertyName">Property Name</param>
    ''' <returns>Wert</returns>
    Public Function GetPropertyValue(oDocument As Object, sCollection As String, sPropertyName As String) As String
        Return ReadProperty(oDocument, sCollection, sPropertyName).Value
    End Function

    ''' <summary>
    ''' Liest ein Dokumentenproperty und erzeugt ein Properties Element
    ''' </summary>
    ''' <param name="oDocument">Open Document</param>
    ''' <param name="sCollection">Collection Name</param>
    ''' <param name="sPropertyName">Property Name</param>
    ''' <returns>Property</returns>
    Public Function ReadProperty(oDocument As Object, sCollection As String, sPropertyName As String) As PropertyElement

        Dim propKey As String = PropertyElement.Key(sCollection, sPropertyName)
        Dim prop As PropertyElement = Nothing
        If Not oDocument Is Nothing Then
            ' Each key is read from a document only once. Later calls return the cached
            ' element without rereading, whatever document is passed.
            If Not _PropertiesList.TryGetValue(propKey, prop) Then
                prop = New PropertyElement(sCollection, sPropertyName)
                _PropertiesList.Add(propKey, prop)
                ' The material is read through Tool_Commons.GetMaterialName, not from the
                ' property sets.
                If prop.IsMaterial Then
                    Dim newMatName As String = Tool_Commons.GetMaterialName(oDocument, _GlobalConfig)
                    Dim mychanges As DocumentChangeInfo = Nothing

                    ' Get changes of doc
                    ' Key ist Pfad, Datei mit Dateierweiterung
                    If (Tool_Commons.DocumentChanges.TryGetValue(oDocument.FullName.ToLower, mychanges)) Then
                        ' Material counts as changed when the recorded name differs from the
                        ' current one or a deletion was recorded.
                        prop.IsChangedMaterial = (mychanges.MaterialName <> newMatName) Or mychanges.MaterialDeleted
                    End If
                    prop.Value = newMatName
                Else
                    prop.Value = SEProperties.GetDocPropertyByName(oDocument, sCollection, sPropertyName)
                    ' A missing custom property is silent, because custom properties may be
                    ' absent. A missing property in any other collection shows a message but
                    ' is still cached with a Nothing value.
                    If prop.Value Is Nothing And (sCollection.ToLower <> "custom") Then
                        MsgBox("Fehler: Eigenschaft <" + sPropertyName + "> ist unbekannt in <" + sCollection + ">")
                    End If
                End If
            Else
            End If

        Else
            ' Without a document a missing key yields a new element that is not added to the
            ' list, so changes to it are not tracked.
            If Not _PropertiesList.TryGetValue(propKey, prop) Then
                prop = New PropertyElement(sCollection, sPropertyName)
            End If
        End If
        Return prop
    End Function

    ''' <summary>
    ''' Speichert eine Property in das übergebene Dokument
    ''' </summary>
    ''' <param name="document">Speicher-Ziel</param>
    ''' <param name="prop">Property zum Speichern</param>
    ''' <returns>True, wenn erfolgreich, sonst False</returns>
    Public Function SaveProperty(document As SolidEdgeFramework_VALRETIA.SolidEdgeDocument, prop As PropertyElement) As Boolean
        If prop.ValueType = "string" Then
            ' Alles, was als string gespeichert ist, hier speichern
            Return SaveProperty(document, prop.PropCollection, prop.PropName, prop.Value)
        Else
            ' nur, wenn es eine custom property ist.
            If prop.PropCollection = "Custom" Then
                If prop.ValueTyped Is Nothing Then
                    ' Spezialbehandlung für NULL-Werte: Zugriff auf Properties vermeiden!
                    ' Hier wird die Property gelöscht
                    Return SEProperties.SetDocCustomProperty(document, "!" & prop.PropName, prop.ValueTyped)
                Else
                    Return SEProperties.SetDocCustomProperty(document, prop.PropName, prop.ValueTyped)
                End If
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Speichert ein Propertie (spez. Wert) in das übergebene Dokument
    ''' </summary>
    ''' <param name="document">Speicher-Ziel</param>
    ''' <param name="collection">PropertyCollection</param>
    ''' <param name="propertyName">PropertyName</param>
    ''' <param name="propertyValue">Propertywert</param>
    ''' <returns>True, wenn erfolgreich, sonst False</returns>
    Private Function SaveProperty(document As SolidEdgeFramework_VALRETIA.SolidEdgeDocument _
                    , collection As String _
                    , propertyName As String _
                    , propertyValue As String) As Boolean

        Dim ret As Boolean = False
        If (Not document Is Nothing) Then
            ' Any case of "MechanicalModeling" is routed to SetMaterial, and the property name
            ' is ignored.
            If (collection.ToUpper = "MECHANICALMODELING") Then
                ' Abziehen der Längeneinheit
                ret = SetMaterial(document, propertyValue)
            Else
                ' An empty string is never written; it is stored as "." and will read back as
                ' ".".
                If (propertyValue = "") Then
                    propertyValue = "."
                End If
                ret = SEProperties.SetDocPropertyByName(document, collection, propertyName, propertyValue)
            End If
        End If
        Return ret
    End Function


    ''' <summary>
    ''' Setzt das Material eines Einzelteils auf das gewünschte Material (wenn vorhanden).
    ''' Es gibt leider keine Möglichkeit, die Groß-/Kleinschreibung zu beachten!
    ''' </summary>
    ''' <param name="seDocument">SolidEdge TeileDokument</param>
    ''' <param name="matName">Name des Materials</param>
    ''' <returns>True, wenn erfolgreich, sonst False</returns>
    Private Function SetMaterial(seDocument As SolidEdgeDocument, ByVal matName As String) As Boolean

        Dim ret As Boolean = False

        ' An empty material name returns False and changes nothing. Clearing the material goes
        ' through one of the MaterialEmptyTexts entries instead.
        If (matName = "") Then
            Return ret
        Else
            ' Only part and sheet metal documents are handled; any other type returns False
            ' without a change.
            If (seDocument.Type = DocumentTypeConstants.igPartDocument _
                    Or seDocument.Type = DocumentTypeConstants.igSheetMetalDocument) Then
                ' Names listed in MaterialEmptyTexts clear the material by writing that text
                ' to the global material parameter instead of applying a table material.
                If (String.IsNullOrEmpty(matName) OrElse _GlobalConfig.GlobalConfigExtended.MaterialEmptyTexts.Contains(matName)) Then
                    Try
                        Call SetMaterialGlobalParam(seDocument, matName)
                        ' SetMaterialGlobalParam catches its own errors, so this branch
                        ' returns True even when the parameter was not set.
                        ret = True

                        Dim changeInfo As DocumentChangeInfo = Nothing
                        ' Key ist Pfad, Datei mit Dateierweiterung
                        If (Tool_Commons.DocumentChanges.TryGetValue(seDocument.FullName.ToLower, changeInfo)) Then
                            ' Only an existing change record is updated; none is created here.
                            ' Clearing the name and the deletion flag makes a later
                            ' ReadProperty compare against Nothing.
                            changeInfo.MaterialDeleted = False
                            changeInfo.MaterialName = Nothing
                        End If

                    Catch ex As Exception
                    End Try
                Else
                    Try
                        Dim oMatTable As SolidEdgeFramework_VALRETIA.MatTable = seDocument.Application.GetMaterialTable()
                        Call oMatTable.ApplyMaterial(seDocument, matName)
                        ret = True

                        Dim changeInfo As DocumentChangeInfo = Nothing
                        ' Key ist Pfad, Datei mit Dateierweiterung
                        If (Tool_Commons.DocumentChanges.TryGetValue(seDocument.FullName.ToLower, changeInfo)) Then
                            changeInfo.MaterialDeleted = False
                            ' Records the applied name so a later ReadProperty can compare the
                            ' document's material against it.
                            changeInfo.MaterialName = matName
                        End If
                    Catch ex As Exception
                        ' On failure a message is shown, False is returned and the change
                        ' record is left as it was.
                        MsgBox(VALRETIATool.MyNls.NLTranslate("Messages", "MsgErrMaterial", matName), MsgBoxStyle.Information)
                    End Try
                End If
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Sets the material of the part to the default Material
    ''' </summary>
    ''' <param name="oDoc">Partdocument opened</param>
    ''' <param name="MatName">Name of material</param>
    Private Sub SetMaterialGlobalParam(oDoc As SolidEdgeDocument,
                                       MatName As String)
        If (oDoc Is Nothing) Then
            Return
        End If

        ' Also accepts the sync part and sheet metal types. Errors from SetGlobalParameter are
        ' ignored.
        If (oDoc.Type = DocumentTypeConstants.igPartDocument _
                    Or oDoc.Type = DocumentTypeConstants.igSyncPartDocument) Then
            Try
                CType(oDoc, SolidEdgePart_VALRETIA.PartDocument).SetGlobalParameter(SolidEdgePart_VALRETIA.PartGlobalConstants.igPartMaterial, MatName)
            Catch ex As Exception
            End Try
        ElseIf (oDoc.Type = DocumentTypeConstants.igSheetMetalDocument _
                    Or oDoc.Type = DocumentTypeConstants.igSyncSheetMetalDocument) Then
            Try
                CType(oDoc, SolidEdgePart_VALRETIA.SheetMetalDocument).SetGlobalParameter(SolidEdgePart_VALRETIA.SheetMetalGlobalConstants.igSheetMetalMaterial, MatName)
            Catch ex As Exception
            End Try
        End If

    End Sub


    ''' <summary>
    ''' Enumerable
    ''' </summary>
    ''' <returns></returns>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        ' The enumerator walks the live list, not a copy, so adding or clearing during
        ' enumeration changes what it returns.
        Return New PropertyInternEnumerator(_PropertiesList)
    End Function


End Class


''' <summary>
''' Property Enumerator
''' </summary>
Class PropertyInternEnumerator
    Implements IEnumerator

    Friend _PropertiesList As SortedList(Of String, PropertyElement)
    Dim position As Integer = -1

    Public Sub New(ByVal list As SortedList(Of String, PropertyElement))
        _PropertiesList = list
    End Sub

    Public Function MoveNext() As Boolean _
     Implements IEnumerator.MoveNext
        ' Starts at -1, so the first MoveNext moves to index 0. An empty list returns False at
        ' once.
        position += 1
        Return (position < _PropertiesList.Count)
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        position = -1
    End Sub

    Public ReadOnly Property Current() As Object _
     Implements IEnumerator.Current
        Get
            Try
                Return _PropertiesList.Values(position)
            Catch ex As IndexOutOfRangeException
                Throw New InvalidOperationException()
            End Try
        End Get
    End Property

End Class

''' <summary>
''' One cached property: its original and current text, an optional typed value for custom
''' properties, and a change flag.
''' </summary>
Class PropertyElement

#Region "Member"

    Friend Property PropCollection As String
    Friend Property PropName As String
    Private _Value As String
    ' string, double, bool or date
    Private _ValueDouble As Double? = Nothing
    Private _ValueBool As Boolean? = Nothing
    Private _ValueDate As DateTime? = Nothing
    Private _ValueInitialized As Boolean = False
    Private _ValueType As String = "string"

    Private _OldValue As String
    Dim _Changed As Boolean = False

    Friend Property IsMapTarget As Boolean = False
    Private _IsMaterial As Boolean = False
    Friend Property IsChangedMaterial As Boolean = False

#End Region

    Private Sub New()

    End Sub


    ''' <summary>
    ''' IsMaterial is fixed here from the collection name, in any case. OldValue starts as
    ''' Nothing.
    ''' </summary>
    Public Sub New(PropCollection As String, PropertyName As String)
        Me.New()
        Me._PropCollection = PropCollection
        Me._PropName = PropertyName
        Me._Value = Nothing
        Me._OldValue = Me.Value
        Me._IsMaterial = (PropCollection.ToUpper = "MECHANICALMODELING")
    End Sub

    Public Overrides Function ToString() As String
        Dim infoMaterial As String = ""
        If (IsMaterial) Then
            infoMaterial = String.Format(",MatChanged={0}", IsChangedMaterial)
        End If
        Return String.Format("{0} (Changed={1}{2})", Value, Changed, infoMaterial)
    End Function

    ''' <summary>
    ''' Returns value (string-representation) (if string or not)
    ''' </summary>
    Friend Property Value As String
        Get
            ' Typed values are returned as the parsed value's ToString, not the text that was
            ' set; e.g. "true" on a bool reads back as "True".
            If (Me._Value Is Nothing) Then
                Return Me._Value
            ElseIf (ValueType = "double") Then
                Return Me._ValueDouble.ToString
            ElseIf (ValueType = "bool") Then
                Return Me._ValueBool.ToString
            ElseIf (ValueType = "date") Then
                Return Me._ValueDate.ToString
            Else
                Return Me._Value
            End If
        End Get
        Set(value As String)
            ' The first assignment only initializes: it sets OldValue, leaves Changed False
            ' and never counts as a change. ReadProperty relies on this when it loads the
            ' document value into a new element.
            If (Me._ValueInitialized) Then
                ' not the first one where we can't verify if it's changed
                If (ValueType <> "string") Then
                    _Changed = True
                End If
                ' Changed is never reset after initialization, so once set every further
                ' assignment is stored.
                If (_Changed) Then
                    Me._Value = value
                    ' immer als string darstellen
                    UpdateTypedValue(value)
                Else
                    ' On an unchanged string property Nothing is ignored, so assigning Nothing
                    ' cannot clear it.
                    If (value Is Nothing) Then
                        ' nothing to do
                    ElseIf (Not (Me._Value = value)) Then
                        ' values differ
                        _Changed = True
                        Me._Value = value
                        UpdateTypedValue(value)
                    End If
                End If
            Else
                ' init property
                _ValueInitialized = True
                ' Assigning Nothing first still uses up the initialization, so the next
                ' non-Nothing assignment counts as a change and OldValue stays Nothing.
                If (value Is Nothing) Then
                    ' nothing to do
                Else
                    Me._Value = value
                    UpdateTypedValue(value)
                    ' OldValue is set only here, so it always holds the first loaded value and
                    ' later changes do not move it.
                    Me._OldValue = value
                End If
                ' not changeable
                _Changed = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets value (typed if typed property)
    ''' </summary>
    Friend ReadOnly Property ValueTyped As Object
        Get
            If (_ValueType = "double") Then
                Return Me._ValueDouble
            ElseIf (_ValueType = "bool") Then
                Return Me._ValueBool
            ElseIf (_ValueType = "date") Then
                Return Me._ValueDate
            Else
                Return Nothing
            End If
        End Get
    End Property


    ''' <summary>
    ''' Setting the type does not reparse the stored text. The typed fields are filled only by
    ''' the next Value assignment, so set ValueType before assigning a typed value.
    ''' </summary>
    Friend Property ValueType As String
        Get
            Return _ValueType
        End Get
        Set(value As String)
            ' Only the exact name "Custom" allows types. Any other collection, and any type
            ' name other than "double", "bool" or "date", falls back to "string".
            If (PropCollection <> "Custom") Then
                ' only custom can handle types
                _ValueType = "string"
            Else
                _ValueType = value
                If (_ValueType = "double" Or _ValueType = "bool" Or _ValueType = "date") Then
                    ' ok
                Else
                    _ValueType = "string"
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Setzt explizit einen Wert (value) auf die Property in der typisierten Bedeutung
    ''' Unterstützt: 
    ''' + String, TimeSpan, TimeDate, double, bool
    ''' Nicht unterstützt: 
    ''' + double[] 
    ''' </summary>
    ''' <param name="value">Neuer Wert</param>
    Private Sub UpdateTypedValue(value As String)
        If (ValueType = "string") Then
            Return
        End If

        ' Clears the text and every typed field before parsing. If the text does not parse
        ' (e.g. "abc" for a double), _Value stays Nothing, so Value and ValueTyped both return
        ' Nothing, and SaveProperty then takes its deletion branch.
        Me._Value = Nothing
        Me._ValueDate = Nothing
        Me._ValueBool = Nothing
        Me._ValueDouble = Nothing
        If (ValueType = "double") Then
            ' auch int
            Dim z As Double
            If (Double.TryParse(value, z)) Then
                Me._ValueDouble = z
                Me._Value = value
            End If
        ElseIf (ValueType = "date") Then
            Dim z As DateTime
            If (DateTime.TryParse(value, z)) Then
                Me._ValueDate = z
                Me._Value = value
            End If
        ElseIf (ValueType = "bool") Then
            Dim z As Boolean
            If (Boolean.TryParse(value, z)) Then
                Me._ValueBool = z
                Me._Value = value
            End If
        End If
    End Sub

    Friend ReadOnly Property OldValue As String
        Get
            Return Me._OldValue
        End Get
    End Property

    Friend ReadOnly Property IsMaterial As Boolean
        Get
            Return _IsMaterial
        End Get
    End Property

    Friend ReadOnly Property Changed As Boolean
        Get
            Return Me._Changed
        End Get
    End Property


    ''' <summary>
    ''' Without spaces
    ''' </summary>
    ''' <returns></returns>
    Friend Function GetKey() As String
        ' Same format as Key, but returns Nothing instead of failing when collection or name
        ' is Nothing.
        If (Not Me._PropCollection Is Nothing) And (Not Me._PropName Is Nothing) Then
            Return String.Concat(Me._PropCollection.ToLower, "|", Me._PropName.ToLower)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns key for sorted list
    ''' </summary>
    ''' <param name="PropCollection"></param>
    ''' <param name="PropertyName"></param>
    ''' <returns>Key</returns>
    Friend Shared Function Key(PropCollection As String _
                                   , PropertyName As String) As String
        ' e.g. ("Custom", "Weight") gives "custom|weight".
        Return String.Concat(PropCollection.ToLower, "|", PropertyName.ToLower)
    End Function

End Class

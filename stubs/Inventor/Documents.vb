' Part of the plain stand-in for Inventor's API (not the real API): documents, their property sets
' and the Apprentice server. A document's type and property sets live in its file as a small XML
' text (root element InventorStandIn), written by Save and FlushToFile and read back by
' Documents.Open and ApprenticeServerComponent.Open. A file without it opens as a new document
' whose type comes from the extension (.ipt, .iam, .idw/.dwg, .ipn).
Imports System.Globalization

Namespace Global.Inventor

    ''' <summary>1-based list that a host or test fills with Add; Item takes a position or a Name.</summary>
    Public Class ObjectList(Of T)
        Implements IEnumerable
        Public ReadOnly Items As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As T
            Get
                ' A string is matched only against each item's Name; Inventor's PropertySets.Item
                ' also accepts a set's internal name.
                If TypeOf Index Is String Then
                    For Each o As T In Items
                        If CObj(o).Name = CStr(Index) Then Return o
                    Next
                    Throw New ArgumentException("No item named " & CStr(Index))
                End If
                Return Items(CInt(Index) - 1)
            End Get
        End Property

        Public Function Add(Item As T) As T
            Items.Add(Item)
            Return Item
        End Function

        ''' <summary>Enumerates a snapshot, so items may be deleted while looping.</summary>
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.ToArray().GetEnumerator()
        End Function
    End Class

    Public Class Documents
        Inherits ObjectList(Of Document)
        Friend ReadOnly App As InventorApplication
        Private ReadOnly aoActivation As New List(Of Document)

        Friend Sub New(poApp As InventorApplication)
            App = poApp
        End Sub

        ''' <summary>The last visible document opened or added that is still open.</summary>
        Friend ReadOnly Property ActiveDocument As Document
            Get
                Return aoActivation.LastOrDefault()
            End Get
        End Property

        Public Function ItemByName(FullDocumentName As String) As Document
            Dim oDoc As Document = Find(FullDocumentName)
            If oDoc Is Nothing Then Throw New ArgumentException("Document not open: " & FullDocumentName)
            Return oDoc
        End Function

        Private Function Find(psName As String) As Document
            Return Items.FirstOrDefault(Function(d) String.Equals(d.FullFileName.Replace("\", "/"), psName.Replace("\", "/"), StringComparison.OrdinalIgnoreCase))   '"/" and "\" alike, as on Windows
        End Function

        Private Sub Activate(poDoc As Document)
            aoActivation.Remove(poDoc)
            If Not poDoc.bClosed Then aoActivation.Add(poDoc)
        End Sub

        Friend Sub Remove(poDoc As Document)
            Items.Remove(poDoc)
            aoActivation.Remove(poDoc)
        End Sub

        ''' <summary>An open document is returned as it is; otherwise OnOpenDocument and OnInitializeDocument are raised around the load.</summary>
        Public Function Open(FullDocumentName As String, Optional OpenVisible As Boolean = True) As Document
            Dim oDoc As Document = Find(FullDocumentName)
            If oDoc Is Nothing Then
                If Not IO.File.Exists(FullDocumentName) Then Throw New IO.FileNotFoundException("Cannot open " & FullDocumentName, FullDocumentName)
                App.ApplicationEvents.RaiseOnOpenDocument(Nothing, FullDocumentName, EventTimingEnum.kBefore)
                oDoc = Document.OfType(_Document.TypeInFile(FullDocumentName))
                oDoc.ReadFile(FullDocumentName)
                oDoc.oDocuments = Me
                Items.Add(oDoc)
                App.ApplicationEvents.RaiseOnInitializeDocument(oDoc, FullDocumentName, EventTimingEnum.kAfter)
                App.ApplicationEvents.RaiseOnOpenDocument(oDoc, FullDocumentName, EventTimingEnum.kAfter)
            End If
            If OpenVisible Then Activate(oDoc)
            Return oDoc
        End Function

        ''' <summary>A new document; an existing template file gives it its property sets and sub type.</summary>
        Public Overloads Function Add(DocumentType As DocumentTypeEnum, Optional TemplateFileName As String = "", Optional CreateVisible As Boolean = True) As Document
            App.ApplicationEvents.RaiseOnNewDocument(Nothing, EventTimingEnum.kBefore)
            Dim oDoc As Document = Document.OfType(DocumentType)
            If Not String.IsNullOrEmpty(TemplateFileName) AndAlso IO.File.Exists(TemplateFileName) Then oDoc.ReadFile(TemplateFileName, True)
            ' The number is the count of all open documents plus one, not a count per type: with
            ' two documents of any type open, a new part is named Part3, where Inventor numbers
            ' each document type on its own.
            oDoc.DisplayName = DocumentType.ToString().Substring(1).Replace("DocumentObject", "") & (Count + 1)
            oDoc.oDocuments = Me
            Items.Add(oDoc)
            App.ApplicationEvents.RaiseOnInitializeDocument(oDoc, "", EventTimingEnum.kAfter)
            App.ApplicationEvents.RaiseOnNewDocument(oDoc, EventTimingEnum.kAfter)
            If CreateVisible Then Activate(oDoc)
            Return oDoc
        End Function
    End Class

    Public Class _Document
        Public FullFileName As String = ""
        Public DisplayName As String = ""
        Public DocumentType As DocumentTypeEnum
        Public DocumentSubType As New DocumentSubType
        Public InternalName As String = NewGuid()
        Public RevisionId As String = NewGuid()
        Public RecentChanges As Integer
        Public FileSaveCounter As Integer
        Public IsModifiable As Boolean = True
        Public HealthStatus As HealthStatusEnum = HealthStatusEnum.kUpToDateHealth
        Public ReadOnly PropertySets As New PropertySets(Me)
        Public BrowserPanes As New ObjectList(Of BrowserPane)
        Public ComponentDefinition As ComponentDefinition
        Friend oDocuments As Documents
        Friend bClosed As Boolean
        Private bDirty As Boolean

        Public Sub New(Optional peType As DocumentTypeEnum = DocumentTypeEnum.kUnknownDocumentObject)
            DocumentType = peType
            ' Only a part gets a sub type ID in this stub; other types keep an empty one, whereas
            ' Inventor gives every document type a sub type ID.
            If peType = DocumentTypeEnum.kPartDocumentObject Then DocumentSubType.DocumentSubTypeID = "{4D29B490-49B2-11D0-93C3-7E0706000000}"
            ' Only some of the standard properties are created, each with an empty string value;
            ' Inventor creates more, such as Creation Time in Design Tracking Properties.
            For Each asSet As String() In {
                    New String() {"Inventor Summary Information", "Title", "Subject", "Author", "Keywords", "Comments", "Last Saved By", "Revision Number"},
                    New String() {"Inventor Document Summary Information", "Category", "Manager", "Company"},
                    New String() {"Design Tracking Properties", "Part Number", "Description", "Project", "Designer", "Cost Center", "Vendor", "Catalog Web Link", "Material", "Density"},
                    New String() {"Inventor User Defined Properties"}}
                ' Each set gets a new random InternalName from PropertySet, whereas Inventor's
                ' standard sets always have the same fixed internal names.
                Dim oSet As PropertySet = PropertySets.Add(asSet(0))
                For i As Integer = 1 To asSet.Length - 1
                    oSet.Items.Add(New [Property](oSet, asSet(i), ""))
                Next
            Next
        End Sub

        Private Shared Function NewGuid() As String
            Return "{" & Guid.NewGuid().ToString().ToUpper() & "}"
        End Function

        Public ReadOnly Property FullDocumentName As String
            Get
                Return FullFileName
            End Get
        End Property

        Public ReadOnly Property File As File
            Get
                Return New File With {.FullFileName = FullFileName}
            End Get
        End Property

        ''' <summary>Reading it on a closed document throws, as a released Inventor object does.</summary>
        Public Property Dirty As Boolean
            Get
                If bClosed Then Throw New InvalidOperationException("The document is closed")
                Return bDirty
            End Get
            Set(value As Boolean)
                bDirty = value
            End Set
        End Property

        ''' <summary>The documents of the occurrences of this document's component definition.</summary>
        Public ReadOnly Property ReferencedDocuments As ObjectList(Of _Document)
            Get
                Dim oList As New ObjectList(Of _Document)
                If ComponentDefinition IsNot Nothing Then
                    For Each oOcc As ComponentOccurrence In ComponentDefinition.Occurrences
                        If oOcc.Definition IsNot Nothing AndAlso oOcc.Definition.Document IsNot Nothing AndAlso Not oList.Items.Contains(oOcc.Definition.Document) Then oList.Add(oOcc.Definition.Document)
                    Next
                End If
                Return oList
            End Get
        End Property

        ''' <summary>Counts one change (RecentChanges) and marks the document dirty.</summary>
        Public Sub Changed()
            RecentChanges += 1
            bDirty = True
        End Sub

        ''' <summary>Raises OnSaveDocument kBefore, writes the file (new RevisionId, FileSaveCounter + 1, RecentChanges 0), raises kAfter.</summary>
        Public Sub Save()
            If String.IsNullOrEmpty(FullFileName) Then Throw New InvalidOperationException("The document has no file name")
            Dim oContext As New NameValueMap
            oContext.Add("SaveFileName", FullFileName)
            oContext.Add("TopLevelSaveFileName", FullFileName)
            If oDocuments IsNot Nothing Then oDocuments.App.ApplicationEvents.RaiseOnSaveDocument(Me, EventTimingEnum.kBefore, oContext)
            FileSaveCounter += 1
            RevisionId = NewGuid()
            RecentChanges = 0                  'a saved document is clean: its changes count from here
            WriteFile()
            bDirty = False
            If oDocuments IsNot Nothing Then oDocuments.App.ApplicationEvents.RaiseOnSaveDocument(Me, EventTimingEnum.kAfter, oContext)
        End Sub

        ''' <summary>Closes without saving and removes the document from Documents.</summary>
        Public Sub Close(Optional SkipSave As Boolean = False)
            ' SkipSave is ignored and nothing is ever saved, whereas in Inventor, False lets a
            ' changed document be saved or prompts for it.
            bClosed = True
            If oDocuments IsNot Nothing Then oDocuments.Remove(Me)
        End Sub

        Friend Sub WriteFile()
            Dim xRoot As New XElement("InventorStandIn",
                New XAttribute("DocumentType", DocumentType.ToString()), New XAttribute("SubType", DocumentSubType.DocumentSubTypeID),
                New XAttribute("InternalName", InternalName), New XAttribute("RevisionId", RevisionId),
                New XAttribute("RecentChanges", RecentChanges), New XAttribute("FileSaveCounter", FileSaveCounter))
            For Each oSet As PropertySet In PropertySets
                Dim xSet As New XElement("PropertySet", New XAttribute("Name", oSet.Name), New XAttribute("InternalName", oSet.InternalName))
                For Each oProp As [Property] In oSet
                    Dim xProp As New XElement("Property", New XAttribute("Name", oProp.Name))
                    ' A value that is not IConvertible, or is an enum, is written with no Type and
                    ' no text, so ReadFile gives it back as Nothing; Inventor keeps such values in
                    ' the file.
                    If TypeOf oProp.Value Is IConvertible AndAlso Not TypeOf oProp.Value Is [Enum] Then
                        xProp.Add(New XAttribute("Type", oProp.Value.GetType().FullName), Convert.ToString(oProp.Value, CultureInfo.InvariantCulture))
                    End If
                    xSet.Add(xProp)
                Next
                xRoot.Add(xSet)
            Next
            xRoot.Save(FullFileName)
        End Sub

        ''' <summary>Reads a stand-in file; as a template only its property sets and sub type are taken.</summary>
        Friend Sub ReadFile(psFile As String, Optional pbTemplate As Boolean = False)
            Dim xRoot As XElement = LoadStandInFile(psFile)
            If Not pbTemplate Then
                FullFileName = psFile
                DisplayName = IO.Path.GetFileName(psFile)
                DocumentType = TypeInFile(psFile)
            End If
            If xRoot Is Nothing Then Return
            DocumentSubType.DocumentSubTypeID = xRoot.@SubType
            If Not pbTemplate Then
                InternalName = xRoot.@InternalName
                RevisionId = xRoot.@RevisionId
                RecentChanges = CInt(xRoot.@RecentChanges)
                FileSaveCounter = CInt(xRoot.@FileSaveCounter)
            End If
            PropertySets.Items.Clear()
            For Each xSet As XElement In xRoot.Elements("PropertySet")
                Dim oSet As PropertySet = PropertySets.Add(xSet.@Name, xSet.@InternalName)
                For Each xProp As XElement In xSet.Elements("Property")
                    Dim oValue As Object = Nothing
                    If xProp.@Type IsNot Nothing Then
                        Dim oType As Type = Type.GetType(xProp.@Type)
                        oValue = If(oType Is Nothing, xProp.Value, Convert.ChangeType(xProp.Value, oType, CultureInfo.InvariantCulture))
                    End If
                    oSet.Items.Add(New [Property](oSet, xProp.@Name, oValue))
                Next
            Next
        End Sub

        Private Shared Function LoadStandInFile(psFile As String) As XElement
            Try
                Dim xRoot As XElement = XElement.Load(psFile)
                If xRoot.Name = "InventorStandIn" Then Return xRoot
            Catch
            End Try
            Return Nothing
        End Function

        ''' <summary>The type written in a stand-in file, else the one its extension stands for.</summary>
        Public Shared Function TypeInFile(psFile As String) As DocumentTypeEnum
            Dim xRoot As XElement = LoadStandInFile(psFile)
            If xRoot IsNot Nothing Then Return CType([Enum].Parse(GetType(DocumentTypeEnum), xRoot.@DocumentType), DocumentTypeEnum)
            Select Case IO.Path.GetExtension(psFile).ToLower()
                Case ".ipt" : Return DocumentTypeEnum.kPartDocumentObject
                Case ".iam" : Return DocumentTypeEnum.kAssemblyDocumentObject
                Case ".idw", ".dwg" : Return DocumentTypeEnum.kDrawingDocumentObject
                Case ".ipn" : Return DocumentTypeEnum.kPresentationDocumentObject
            End Select
            Return DocumentTypeEnum.kUnknownDocumentObject
        End Function
    End Class

    Public Class Document
        Inherits _Document

        Public Sub New(Optional peType As DocumentTypeEnum = DocumentTypeEnum.kUnknownDocumentObject)
            MyBase.New(peType)
        End Sub

        Friend Shared Function OfType(peType As DocumentTypeEnum) As Document
            Select Case peType
                Case DocumentTypeEnum.kPartDocumentObject : Return New PartDocument
                Case DocumentTypeEnum.kAssemblyDocumentObject : Return New AssemblyDocument
                Case DocumentTypeEnum.kDrawingDocumentObject : Return New DrawingDocument
                Case DocumentTypeEnum.kPresentationDocumentObject : Return New PresentationDocument
            End Select
            Return New Document(peType)
        End Function
    End Class

    Public Class PartDocument
        Inherits Document
        Public ActiveAppearance As New Asset With {.DisplayName = "Default"}

        Public Sub New()
            MyBase.New(DocumentTypeEnum.kPartDocumentObject)
            ComponentDefinition = New PartComponentDefinition(Me)
        End Sub
    End Class

    Public Class AssemblyDocument
        Inherits Document

        Public Sub New()
            MyBase.New(DocumentTypeEnum.kAssemblyDocumentObject)
            ComponentDefinition = New AssemblyComponentDefinition(Me)
        End Sub
    End Class

    Public Class DrawingDocument
        Inherits Document
        Public Parameters As New Parameters

        Public Sub New()
            MyBase.New(DocumentTypeEnum.kDrawingDocumentObject)
        End Sub
    End Class

    Public Class PresentationDocument
        Inherits Document

        Public Sub New()
            MyBase.New(DocumentTypeEnum.kPresentationDocumentObject)
        End Sub
    End Class

    Public Class DocumentSubType
        Public DocumentSubTypeID As String = ""
    End Class

    Public Class File
        Public FullFileName As String = ""
    End Class

    Public Class Asset
        Public DisplayName As String = ""
    End Class

    ''' <summary>Only referenced by an Imports line of the code.</summary>
    Public Class DrawingViewsEnumerator
        Inherits ObjectList(Of Object)
    End Class

    Public Class BrowserPane
        Public Name As String = ""
        Public BuiltIn As Boolean = True
        Public TopNode As New BrowserNode
    End Class

    Public Class BrowserNode
        Public BrowserNodeDefinition As New BrowserNodeDefinition
        Public BrowserNodes As New ObjectList(Of BrowserNode)
    End Class

    Public Class BrowserNodeDefinition
        Public Label As String = ""
    End Class

    Public Class PropertySets
        Inherits ObjectList(Of PropertySet)
        Public ReadOnly Parent As _Document

        Public Sub New(poParent As _Document)
            Parent = poParent
        End Sub

        ''' <summary>A new empty set; a name already present throws.</summary>
        Public Overloads Function Add(Name As String, Optional InternalName As Object = Nothing) As PropertySet
            If Items.Any(Function(s) s.Name = Name) Then Throw New ArgumentException("Property set exists: " & Name)
            Dim oSet As New PropertySet(Me, Name)
            If TypeOf InternalName Is String Then oSet.InternalName = CStr(InternalName)
            Items.Add(oSet)
            Return oSet
        End Function

        ''' <summary>Writes the document's file.</summary>
        Public Sub FlushToFile()
            Parent.WriteFile()
        End Sub
    End Class

    Public Class PropertySet
        Inherits ObjectList(Of [Property])
        Public ReadOnly Parent As PropertySets
        Public Name As String
        ''' <summary>
        ''' A fresh random ID for every set, including sets read from a file without an
        ''' InternalName.
        ''' </summary>
        Public InternalName As String = "{" & Guid.NewGuid().ToString().ToUpper() & "}"

        Public Sub New(poParent As PropertySets, psName As String)
            Parent = poParent
            Name = psName
        End Sub

        ''' <summary>A new property; a name already present throws.</summary>
        Public Overloads Function Add(PropValue As Object, Optional Name As Object = Nothing, Optional PropId As Object = Nothing) As [Property]
            If Items.Any(Function(p) p.Name = CStr(Name)) Then Throw New ArgumentException("Property exists: " & CStr(Name))
            Dim oProp As New [Property](Me, CStr(Name), PropValue)
            Items.Add(oProp)
            Parent.Parent.Changed()
            Return oProp
        End Function
    End Class

    Public Class [Property]
        Public ReadOnly Parent As PropertySet
        Public Name As String
        Private oValue As Object

        Public Sub New(poParent As PropertySet, psName As String, poValue As Object)
            Parent = poParent
            Name = psName
            oValue = poValue
        End Sub

        ''' <summary>Setting it counts a change of the document.</summary>
        Public Property Value As Object
            Get
                Return oValue
            End Get
            Set(value As Object)
                oValue = value
                Parent.Parent.Parent.Changed()
            End Set
        End Property

        Public Sub Delete()
            Parent.Items.Remove(Me)
            Parent.Parent.Parent.Changed()
        End Sub
    End Class

    ''' <summary>Opens documents from their files, apart from any application.</summary>
    Public Class ApprenticeServerComponent
        Public Function Open(FullDocumentName As String) As ApprenticeServerDocument
            If Not IO.File.Exists(FullDocumentName) Then Throw New IO.FileNotFoundException("Cannot open " & FullDocumentName, FullDocumentName)
            ' ComponentDefinition stays Nothing even for a part or assembly file, so
            ' ReferencedDocuments is empty; Inventor's Apprentice gives part and assembly
            ' documents a component definition.
            Dim oDoc As New ApprenticeServerDocument
            oDoc.ReadFile(FullDocumentName)
            Return oDoc
        End Function

        ''' <summary>
        ''' The body is empty, so the documents that Open returned stay as they are; Inventor's
        ''' Apprentice Close closes the documents it opened.
        ''' </summary>
        Public Sub Close()
        End Sub
    End Class

    Public Class ApprenticeServerDocument
        Inherits Document
    End Class

End Namespace

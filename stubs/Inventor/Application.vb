' Part of the plain stand-in for Inventor's API (not the real API): the application, its events and
' the add-in interfaces. InventorApplication is what a host program creates.
Imports System.Runtime.InteropServices

Namespace Global.Inventor
    ''' <summary>
    ''' Calls go through IDispatch using these DispIds, so each must match the id in Inventor's type
    ''' library.
    ''' </summary>
    <ComImport()>
    <GuidAttribute("70109AA0-63C1-11D2-B78B-0060B0EC020B")>
    <System.Reflection.DefaultMember("Type")>
    <InterfaceTypeAttribute(ComInterfaceType.InterfaceIsIDispatch)>
    Public Interface Application

        <DispId(0)>
        ReadOnly Property [Type] As Inventor.ObjectTypeEnum

        <DispId(50331956)>
        ReadOnly Property SoftwareVersion As <MarshalAs(UnmanagedType.Interface)> Inventor.SoftwareVersion

        <DispId(50331905)>
        ReadOnly Property ActiveDocument As <MarshalAs(UnmanagedType.Interface)> Inventor._Document

        ReadOnly Property ActiveDocumentType As DocumentTypeEnum
        ReadOnly Property ApplicationEvents As ApplicationEvents
        ReadOnly Property CommandManager As CommandManager
        ReadOnly Property DesignProjectManager As DesignProjectManager
        ReadOnly Property Documents As Documents
        ReadOnly Property TransientGeometry As TransientGeometry
        ReadOnly Property UserInterfaceManager As UserInterfaceManager
        Property UserName As String
        ReadOnly Property LanguageCode As String
        Sub Quit()

    End Interface

    ''' <summary>The application object a host creates (New InventorApplication) and hands to add-ins.</summary>
    Public Class InventorApplication
        Implements Application

        ''' <summary>The application created last; objects made without one (New SurfaceBody) use it.</summary>
        Public Shared Current As InventorApplication
        Public ReadOnly Property Documents As New Documents(Me) Implements Application.Documents
        Public ReadOnly Property ApplicationEvents As New ApplicationEvents Implements Application.ApplicationEvents
        Public ReadOnly Property CommandManager As New CommandManager Implements Application.CommandManager
        Public ReadOnly Property DesignProjectManager As New DesignProjectManager Implements Application.DesignProjectManager
        Public ReadOnly Property TransientGeometry As New TransientGeometry Implements Application.TransientGeometry
        Public ReadOnly Property UserInterfaceManager As New UserInterfaceManager Implements Application.UserInterfaceManager
        Public ReadOnly Property SoftwareVersion As New SoftwareVersion Implements Application.SoftwareVersion
        Public Property UserName As String = System.Environment.UserName Implements Application.UserName
        ''' <summary>
        ''' LanguageCode defaults to "de-DE" here, whatever language a real Inventor installation
        ''' would report.
        ''' </summary>
        Public Property LanguageCode As String = "de-DE" Implements Application.LanguageCode
        ''' <summary>Set by Quit.</summary>
        Public HasQuit As Boolean

        ''' <summary>
        ''' A real Inventor Application is never made with New. A host gets it through COM, and an
        ''' add-in gets it from its site. Here each New also replaces the shared Current.
        ''' </summary>
        Public Sub New()
            Current = Me
        End Sub

        Public ReadOnly Property Type As ObjectTypeEnum Implements Application.Type
            Get
                Return ObjectTypeEnum.kApplicationObject
            End Get
        End Property

        Public ReadOnly Property ActiveDocument As _Document Implements Application.ActiveDocument
            Get
                Return Documents.ActiveDocument
            End Get
        End Property

        Public ReadOnly Property ActiveDocumentType As DocumentTypeEnum Implements Application.ActiveDocumentType
            Get
                If ActiveDocument Is Nothing Then Return DocumentTypeEnum.kNoDocument
                Return ActiveDocument.DocumentType
            End Get
        End Property

        ''' <summary>Closes every document without saving.</summary>
        Public Sub Quit() Implements Application.Quit
            ' Unlike real Inventor, where Quit ends the application, this only closes each open
            ' document without saving (Close(True)) and sets HasQuit.
            For Each oDoc As _Document In Documents
                oDoc.Close(True)
            Next
            HasQuit = True
        End Sub
    End Class

    Public Class SoftwareVersion
        ''' <summary>
        ''' DisplayVersion is fixed at "2024" in this stub, whatever version is actually in use.
        ''' </summary>
        Public DisplayVersion As String = "2024"
    End Class

    Public Interface ApplicationAddInServer
        Sub Activate(AddInSiteObject As ApplicationAddInSite, FirstTime As Boolean)
        Sub Deactivate()
        Sub ExecuteCommand(CommandID As Integer)
        ReadOnly Property Automation As Object
    End Interface

    Public Class ApplicationAddInSite
        Public Application As Application
        Public Sub New(Optional poApplication As Application = Nothing)
            Application = poApplication
        End Sub
    End Class

    ''' <summary>
    ''' Raised by Documents.Open, Documents.Add and Document.Save (kBefore, then kAfter); a host or
    ''' test may also raise them itself through the Raise... methods.
    ''' </summary>
    Public Class ApplicationEvents
        Public Event OnOpenDocument(DocumentObject As _Document, FullDocumentName As String, BeforeOrAfter As EventTimingEnum, Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)
        Public Event OnInitializeDocument(DocumentObject As _Document, FullDocumentName As String, BeforeOrAfter As EventTimingEnum, Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)
        Public Event OnNewDocument(DocumentObject As _Document, BeforeOrAfter As EventTimingEnum, Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)
        Public Event OnSaveDocument(DocumentObject As _Document, BeforeOrAfter As EventTimingEnum, Context As NameValueMap, ByRef HandlingCode As HandlingCodeEnum)

        ''' <summary>
        ''' The Raise methods exist only in this stub. In Inventor the application itself fires
        ''' these events, and add-ins can only handle them.
        ''' </summary>
        Public Function RaiseOnOpenDocument(poDoc As _Document, psName As String, pTiming As EventTimingEnum, Optional poContext As NameValueMap = Nothing) As HandlingCodeEnum
            Dim eCode As HandlingCodeEnum = HandlingCodeEnum.kEventNotHandled
            RaiseEvent OnOpenDocument(poDoc, psName, pTiming, If(poContext, New NameValueMap), eCode)
            Return eCode
        End Function

        Public Function RaiseOnInitializeDocument(poDoc As _Document, psName As String, pTiming As EventTimingEnum, Optional poContext As NameValueMap = Nothing) As HandlingCodeEnum
            Dim eCode As HandlingCodeEnum = HandlingCodeEnum.kEventNotHandled
            RaiseEvent OnInitializeDocument(poDoc, psName, pTiming, If(poContext, New NameValueMap), eCode)
            Return eCode
        End Function

        Public Function RaiseOnNewDocument(poDoc As _Document, pTiming As EventTimingEnum, Optional poContext As NameValueMap = Nothing) As HandlingCodeEnum
            Dim eCode As HandlingCodeEnum = HandlingCodeEnum.kEventNotHandled
            RaiseEvent OnNewDocument(poDoc, pTiming, If(poContext, New NameValueMap), eCode)
            Return eCode
        End Function

        Public Function RaiseOnSaveDocument(poDoc As _Document, pTiming As EventTimingEnum, Optional poContext As NameValueMap = Nothing) As HandlingCodeEnum
            Dim eCode As HandlingCodeEnum = HandlingCodeEnum.kEventNotHandled
            RaiseEvent OnSaveDocument(poDoc, pTiming, If(poContext, New NameValueMap), eCode)
            Return eCode
        End Function
    End Class

    ''' <summary>Name/value pairs, 1-based like Inventor's.</summary>
    Public Class NameValueMap
        Private ReadOnly asNames As New List(Of String)
        Private ReadOnly aoValues As New List(Of Object)

        Public ReadOnly Property Count As Integer
            Get
                Return asNames.Count
            End Get
        End Property

        Public Sub Add(Name As String, Value As Object)
            asNames.Add(Name)
            aoValues.Add(Value)
        End Sub

        Public ReadOnly Property Name(Index As Integer) As String
            Get
                Return asNames(Index - 1)
            End Get
        End Property

        ''' <summary>By 1-based position or by name.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                If TypeOf Index Is String Then Return aoValues(asNames.IndexOf(CStr(Index)))
                Return aoValues(CInt(Index) - 1)
            End Get
        End Property
    End Class

    Public Class DesignProjectManager
        Public ActiveDesignProject As New DesignProject
    End Class

    Public Class DesignProject
        Public Name As String = "Default"
        Public FullFileName As String = ""
        Public WorkspacePath As String = ""
        Public ContentCenterPath As String = ""
        Public TemplatesPath As String = ""
        Public TemplatesPathOverridden As Boolean
        Public OldVersionsToKeep As Integer = -1
        Public StylesLibraryAccess As StylesLibraryAccessEnum = StylesLibraryAccessEnum.kReadOnlyStylesLibraryAccess
        Public AppearanceLibraries As New ObjectList(Of AssetLibrary)
        Public ActiveAppearanceLibrary As New AssetLibrary
        Public WorkgroupPaths As New ProjectPaths
    End Class

    Public Class AssetLibrary
        Public DisplayName As String = ""
        Public LibraryFilename As String = ""
    End Class

    Public Class ProjectPaths
        Inherits ObjectList(Of ProjectPath)
    End Class

    Public Class ProjectPath
        Public Name As String = ""
        Public Path As String = ""
    End Class

End Namespace

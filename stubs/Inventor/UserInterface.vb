' Part of the plain stand-in for Inventor's API (not the real API): commands, button definitions,
' ribbons and the classic panel bar. Buttons added to panels stay there, so a test can find them.
Namespace Global.Inventor

    Public Class CommandManager
        Public ControlDefinitions As New ControlDefinitions
        ''' <summary>Internal name of the running command ("" when none); set by the host.</summary>
        Public ActiveCommand As String = ""
        Public UserInputEvents As New UserInputEvents
    End Class

    Public Class UserInputEvents
    End Class

    ''' <summary>Holds the built-in AppIsometricViewCmd, AppArrangeAllWindowsCmd and AppAllWorkfeaturesCmd.</summary>
    Public Class ControlDefinitions
        Inherits ObjectList(Of ControlDefinition)

        Public Sub New()
            ' Only these three built-in definitions exist here; Inventor has many more, so any
            ' other built-in command is absent.
            For Each sName As String In {"AppIsometricViewCmd", "AppArrangeAllWindowsCmd", "AppAllWorkfeaturesCmd"}
                Items.Add(New ButtonDefinition With {.InternalName = sName, .DisplayName = sName})
            Next
        End Sub

        ''' <summary>A new button definition; an internal name already present throws.</summary>
        Public Function AddButtonDefinition(DisplayName As String, InternalName As String, Classification As CommandTypesEnum,
                                            Optional ClientId As Object = Nothing, Optional DescriptionText As String = "",
                                            Optional ToolTipText As String = "", Optional StandardIcon As Object = Nothing,
                                            Optional LargeIcon As Object = Nothing) As ButtonDefinition
            If Items.Any(Function(d) d.InternalName = InternalName) Then Throw New ArgumentException("Control definition exists: " & InternalName)
            Dim oDef As New ButtonDefinition With {.DisplayName = DisplayName, .InternalName = InternalName, .Classification = Classification,
                .ClientId = CStr(ClientId), .DescriptionText = DescriptionText, .ToolTipText = ToolTipText, .StandardIcon = StandardIcon, .LargeIcon = LargeIcon}
            Items.Add(oDef)
            Return oDef
        End Function
    End Class

    Public MustInherit Class ControlDefinition
        Public Name As String
        Public DisplayName As String = ""
        Public DescriptionText As String = ""
        Public ToolTipText As String = ""
        Public ClientId As String = ""
        Public StandardIcon As Object
        Public LargeIcon As Object
        Public Classification As CommandTypesEnum

        Public Property InternalName As String
            Get
                Return Name
            End Get
            Set(value As String)
                Name = value
            End Set
        End Property

        Public MustOverride Sub Execute()
    End Class

    Public Class ButtonDefinition
        Inherits ControlDefinition
        Public Event OnExecute(Context As NameValueMap)

        ''' <summary>Raises OnExecute, as clicking the button does.</summary>
        Public Overrides Sub Execute()
            RaiseEvent OnExecute(New NameValueMap)
        End Sub
    End Class

    ''' <summary>Ribbons "ZeroDoc", "Part", "Assembly" and "Drawing"; environment "AMxAssemblyEnvironment".</summary>
    Public Class UserInterfaceManager
        Public InterfaceStyle As InterfaceStyleEnum = InterfaceStyleEnum.kRibbonInterface
        Public Ribbons As New ObjectList(Of Ribbon)
        Public Environments As New ObjectList(Of Environment)

        Public Sub New()
            ' Only these four ribbons with a few tabs each, and only one environment, exist here;
            ' Inventor has more of each.
            For Each asRibbon As String() In {New String() {"ZeroDoc", "id_GetStarted", "id_TabTools"},
                                              New String() {"Part", "id_TabModel", "id_TabInspect", "id_TabTools"},
                                              New String() {"Assembly", "id_TabAssemble", "id_TabInspect", "id_TabTools"},
                                              New String() {"Drawing", "id_TabPlaceViews", "id_TabTools"}}
                Dim oRibbon As Ribbon = Ribbons.Add(New Ribbon With {.InternalName = asRibbon(0)})
                For i As Integer = 1 To asRibbon.Length - 1
                    oRibbon.RibbonTabs.Add(New RibbonTab With {.InternalName = asRibbon(i)})
                Next
            Next
            Environments.Add(New Environment With {.InternalName = "AMxAssemblyEnvironment"})
        End Sub
    End Class

    Public Class Ribbon
        Public InternalName As String = ""
        Public RibbonTabs As New ObjectList(Of RibbonTab)

        Public ReadOnly Property Name As String
            Get
                Return InternalName
            End Get
        End Property
    End Class

    Public Class RibbonTab
        Public InternalName As String = ""
        Public RibbonPanels As New RibbonPanels

        Public ReadOnly Property Name As String
            Get
                Return InternalName
            End Get
        End Property
    End Class

    Public Class RibbonPanels
        Inherits ObjectList(Of RibbonPanel)

        Public Overloads Function Add(DisplayName As String, InternalName As String, ClientId As String,
                                      Optional TargetPanelInternalName As String = "", Optional InsertBeforeTargetPanel As Boolean = False) As RibbonPanel
            ' TargetPanelInternalName and InsertBeforeTargetPanel are ignored here and the panel
            ' always goes last; Inventor places it beside the target panel.
            Return Add(New RibbonPanel With {.DisplayName = DisplayName, .InternalName = InternalName, .ClientId = ClientId})
        End Function
    End Class

    Public Class RibbonPanel
        Public DisplayName As String = ""
        Public InternalName As String = ""
        Public ClientId As String = ""
        Public CommandControls As New CommandControls

        Public ReadOnly Property Name As String
            Get
                Return InternalName
            End Get
        End Property
    End Class

    Public Class CommandControls
        Inherits ObjectList(Of CommandControl)

        Public Function AddButton(ButtonDefinition As ButtonDefinition, Optional UseLargeIcon As Boolean = False, Optional ShowText As Boolean = True,
                                  Optional TargetControlInternalName As String = "", Optional InsertBeforeTargetControl As Boolean = False) As CommandControl
            If ButtonDefinition Is Nothing Then Throw New ArgumentNullException("ButtonDefinition")
            ' TargetControlInternalName and InsertBeforeTargetControl are ignored here and the
            ' button always goes last; Inventor inserts it beside the target control.
            Return Add(New CommandControl With {.ControlDefinition = ButtonDefinition, .UseLargeIcon = UseLargeIcon, .ShowText = ShowText})
        End Function
    End Class

    Public Class CommandControl
        Public ControlDefinition As ControlDefinition
        Public UseLargeIcon As Boolean
        Public ShowText As Boolean

        Public ReadOnly Property Name As String
            Get
                Return ControlDefinition.InternalName
            End Get
        End Property
    End Class

    ''' <summary>A classic user-interface environment with its panel bar.</summary>
    Public Class Environment
        Public InternalName As String = ""
        Public PanelBar As New PanelBar

        Public ReadOnly Property Name As String
            Get
                Return InternalName
            End Get
        End Property
    End Class

    Public Class PanelBar
        Public DefaultCommandBar As New CommandBar
    End Class

    Public Class CommandBar
        Public Controls As New CommandBarControls
    End Class

    Public Class CommandBarControls
        Inherits ObjectList(Of CommandBarControl)

        Public Function AddButton(ButtonDefinition As ButtonDefinition, Optional Before As Integer = 0) As CommandBarControl
            If ButtonDefinition Is Nothing Then Throw New ArgumentNullException("ButtonDefinition")
            ' Before is ignored here and the button always goes last; in Inventor it sets the
            ' button's position.
            Return Add(New CommandBarControl With {.ControlDefinition = ButtonDefinition})
        End Function
    End Class

    Public Class CommandBarControl
        Public ControlDefinition As ControlDefinition
    End Class

    ''' <summary>A picture (button icon); a converter returns an object implementing it.</summary>
    Public Interface IPictureDisp
        Inherits stdole.IPictureDisp
    End Interface

End Namespace

Namespace Global.stdole
    ''' <summary>Part of the plain stand-in: the OLE picture interface (stdole.dll is not among the net48 reference assemblies).</summary>
    Public Interface IPictureDisp
        ReadOnly Property Handle As Integer
    End Interface
End Namespace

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

    End Interface
End Namespace

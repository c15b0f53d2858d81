' Declares a minimal IDispatch COM interface with only Initialised and Dispose, at DispIds 1 and
' 2.
Imports System.Runtime.InteropServices

Namespace RENVIMEX

    <Guid("2A9775D8-B2D5-4150-8A0F-B6310403782E")> _
     <InterfaceType(ComInterfaceType.InterfaceIsIDispatch)> _
    Public Interface MELRILIXEngine
        <DispId(1)> Sub Initialised()
        <DispId(2)> Sub Dispose()
    End Interface
End Namespace

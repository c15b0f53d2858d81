' The host's part for the COM parts: creates a COM class by ProgId and calls its members late
' bound, as a COM host does.
'   ComHost <ProgId> <Member>[:arg1|arg2|...] ...
' An argument @file passes that file's lines as a String array whose element 0 is empty.
Imports System.IO

Module Program

    Function Main(args As String()) As Integer
        If args.Length < 1 Then
            Console.WriteLine("usage: ComHost <ProgId> <Member>[:arg1|arg2|...] ...")
            Return 2
        End If
        Dim oCom As Object = CreateObject(args(0))
        For i As Integer = 1 To args.Length - 1
            Dim sCall As String = args(i)
            Dim sName As String = sCall
            Dim aArgs As Object() = New Object() {}
            Dim iColon As Integer = sCall.IndexOf(":"c)
            If iColon > 0 Then
                sName = sCall.Substring(0, iColon)
                aArgs = Array.ConvertAll(sCall.Substring(iColon + 1).Split("|"c), AddressOf ToArgument)
            End If
            Dim oResult As Object = CallByName(oCom, ClassMember(oCom, sName), CallType.Method, aArgs)
            Console.WriteLine(sName & " => " & Describe(oResult))
        Next
        Return 0
    End Function

    ' A COM host calls the members of the class's interfaces by their names there, which the class
    ' may implement under another name.
    Private Function ClassMember(oCom As Object, sName As String) As String
        For Each tInterface As Type In oCom.GetType().GetInterfaces()
            Dim oMap = oCom.GetType().GetInterfaceMap(tInterface)
            For i As Integer = 0 To oMap.InterfaceMethods.Length - 1
                If String.Equals(oMap.InterfaceMethods(i).Name, sName, StringComparison.OrdinalIgnoreCase) Then Return oMap.TargetMethods(i).Name
            Next
        Next
        Return sName
    End Function

    Private Function ToArgument(sArg As String) As Object
        If sArg.StartsWith("@") Then
            Dim aLines As New List(Of String) From {""}
            aLines.AddRange(File.ReadAllLines(sArg.Substring(1)))
            Return aLines.ToArray()
        End If
        Return sArg
    End Function

    Private Function Describe(oResult As Object) As String
        If oResult Is Nothing Then Return "(nothing)"
        If TypeOf oResult Is Array Then
            Return String.Join(", ", CType(oResult, Array).Cast(Of Object).Select(Function(o) CStr(o)))
        End If
        Return CStr(oResult)
    End Function

End Module

Imports System.Data.SqlClient
Imports System.Windows.Forms

''' <summary>
''' Lets the user pick one of the MYOB AE databases that lookup.xml names: CONNECTIONARRAY holds
''' their connection strings, SELECTEDCONNECTION gives back the chosen server's name (OK).
''' </summary>
Public Class DatabaseConnectionDialog
    Inherits System.Windows.Forms.Form

    Private WithEvents lstConnections As New ListBox
    Private WithEvents OK_Button As New Button
    Private WithEvents Cancel_Button As New Button

    ''' <summary>
    ''' Must be set before the form is shown, because Load loops over it and a For Each over Nothing
    ''' throws.
    ''' </summary>
    Public Property CONNECTIONARRAY As ArrayList
    Public Property SELECTEDCONNECTION As String = ""

    Public Sub New()
        Text = "Select MYOB AE database"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Drawing.Size(320, 200)
        lstConnections.SetBounds(12, 12, 296, 140)
        OK_Button.Text = "OK"
        OK_Button.SetBounds(152, 164, 75, 25)
        Cancel_Button.Text = "Cancel"
        Cancel_Button.SetBounds(233, 164, 75, 25)
        Controls.AddRange(New Control() {lstConnections, OK_Button, Cancel_Button})
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
    End Sub

    Private Sub DatabaseConnectionDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
        lstConnections.Items.Clear()
        For Each sConnection As String In CONNECTIONARRAY
            ' Only the Data Source part is listed. For example, "Server=SQL01;Database=AE" shows
            ' as SQL01, so two databases on one server appear as two identical entries. A
            ' malformed string throws here.
            lstConnections.Items.Add(New SqlConnectionStringBuilder(sConnection).DataSource)
        Next
        ' Selecting the first entry lets Enter or OK work without a click. With an empty list
        ' nothing is selected and OK does nothing.
        If lstConnections.Items.Count > 0 Then lstConnections.SelectedIndex = 0
    End Sub

    ''' <summary>
    ''' Double-clicking an entry acts as OK.
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click, lstConnections.DoubleClick
        If lstConnections.SelectedItem Is Nothing Then Exit Sub
        ' This is the server name shown in the list, not the connection string, so the caller must
        ' map it back to an entry of CONNECTIONARRAY.
        SELECTEDCONNECTION = CStr(lstConnections.SelectedItem)
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

End Class

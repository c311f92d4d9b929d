' Lets the user choose among MS Access, MS SQL Server and Oracle, edit that provider's connection
' details, test them and save them. On load, the authentication default is set first and then the
' stored settings are read by LoadDatabaseDetails. Selecting the stored provider in drp_dataType
' fires its change handler, which resizes the form and shows the matching panel. Saving and
' testing both branch on the same provider strings and read only the controls of that provider's
' panel. Every close, whether after a save or from the close button, ends by calling
' DatabaseConnection.UnloadDB(False).
Imports System.Windows.Forms
Public Class frmDatabaseSettings

    Private SelectedProvider As String
    Private Sub frmDatabaseSettings_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' This runs on every close path, including the Me.Close calls in the save and close button
        ' handlers.
        DatabaseConnection.UnloadDB(False)
    End Sub

    Private Sub frmDatabaseSettings_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This is set before the stored settings load so the authentication drop-down always has a
        ' value. Setting it fires the authentication handler, which disables the SQL user name and
        ' password. A saved SQL Server configuration later overwrites it.
        drp_AuthenticationType.SelectedItem = "Windows Authentication"
        LoadDatabaseDetails()
    End Sub

    Private Sub btn_save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_save.Click
        Dim objErr As New ErrorObj
        ' The provider is matched by exact text, so each save call gets only the controls of the
        ' visible panel. The Oracle branch passes the literal "Oracle" instead of the selected
        ' item.
        If drp_dataType.SelectedItem = "MS Access" Then
            SettingsManagement.SaveDBSettings(drp_dataType.SelectedItem, txt_filepath.Text, chk_IsPasswordProtected.Checked, txt_password.Text, objErr)
        ElseIf drp_dataType.SelectedItem = "MS SQL Server" Then
            SettingsManagement.SaveSqlDBSettings(drp_dataType.SelectedItem, txt_DatabaseServer.Text, txt_DatabaseName.Text, drp_AuthenticationType.SelectedItem, txt_DatabaseUserName.Text, txt_SQLPassword.Text, objErr)
        ElseIf drp_dataType.SelectedItem = "Oracle" Then
            SettingsManagement.SaveOracleDBSettings("Oracle", txt_Host.Text, txt_Username.Text, txt_OraclePassword.Text, Txt_Port.Text, txt_Service.Text, objErr)
        End If
        ' Failures come back as text in ErrorObj, not as exceptions. A non-empty message returns
        ' early and keeps the form open with the user's input intact.
        If objErr.Message() <> "" Then
            MessageBox.Show(objErr.Message.ToString, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        MessageBox.Show("Database settings saved Successfully.", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Me.Close()
    End Sub

    Private Sub btn_Browse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_Browse.Click
        ofd.Filter = "MS Access Database File|*.mdb;*.mdbx"
        ' If the dialog is cancelled or returns no file name, the current path is kept.
        If ofd.ShowDialog = Windows.Forms.DialogResult.OK Then
            If ofd.FileName <> "" Then
                txt_filepath.Text = ofd.FileName
            End If
        End If
    End Sub

    Private Sub chk_IsPasswordProtected_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chk_IsPasswordProtected.CheckedChanged
        ' Only the enabled state changes. The password text is still passed to save and test
        ' whether or not the box is ticked.
        If chk_IsPasswordProtected.Checked Then
            txt_password.Enabled = True
            Label3.Enabled = True
        Else
            txt_password.Enabled = False
            Label3.Enabled = False
        End If
    End Sub

    Private Sub btn_close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_close.Click
        Me.Close()
    End Sub

    Private Sub btn_TestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btn_TestConnection.Click
        Dim connectedToDB As String = ""
        If drp_dataType.SelectedItem = "MS Access" Then
            connectedToDB = DatabaseConnection.TestDB(drp_dataType.SelectedItem, txt_filepath.Text, chk_IsPasswordProtected.Checked, txt_password.Text)
        ElseIf drp_dataType.SelectedItem = "MS SQL Server" Then
            connectedToDB = DatabaseConnection.TestSqlDB(drp_dataType.SelectedItem, txt_DatabaseServer.Text, txt_DatabaseName.Text, drp_AuthenticationType.Text, txt_DatabaseUserName.Text, txt_SQLPassword.Text)
        ElseIf drp_dataType.SelectedItem = "Oracle" Then
            connectedToDB = DatabaseConnection.TestOracleDB(txt_Host.Text, txt_Username.Text, txt_OraclePassword.Text, Txt_Port.Text, txt_Service.Text)
        End If

        ' The Test methods report success as an empty string and failure as error text, which is
        ' shown after an "Error: " prefix.
        If connectedToDB.Equals("") Then
            MessageBox.Show("Connection established Successfully.", "Success", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Else
            MessageBox.Show("Error: " & connectedToDB, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Public Sub LoadDatabaseDetails()
        Dim objErr As New ErrorObj
        Dim database, password, filepath, dbServer, sqlServerAuthentication, userName, oracleport, oracleservice As String

        Dim isPasswordProtected As Boolean
        ' Every output starts empty, so any value GetDBSettings does not fill stays blank in the
        ' controls.
        database = ""
        filepath = ""
        password = ""
        dbServer = ""
        sqlServerAuthentication = ""
        userName = ""
        oracleport = ""
        oracleservice = ""

        SettingsManagement.GetDBSettings(database, dbServer, filepath, sqlServerAuthentication, isPasswordProtected, userName, password, oracleport, oracleservice, objErr)
        If objErr.Message <> "" Then
            MessageBox.Show(objErr.Message, "error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            ' Setting this fires drp_dataType_SelectedIndexChanged, which lays out and shows the
            ' panel for the stored provider before its fields are filled.
            drp_dataType.SelectedItem = database

            If database = "MS Access" Then
                txt_filepath.Text = filepath
                chk_IsPasswordProtected.Checked = isPasswordProtected
                txt_password.Text = password
                ' An empty stored path falls back to eTimeTrackLite1.mdb in the application
                ' folder. For example, a folder of C:\App gives C:\App\eTimeTrackLite1.mdb.
                If filepath = "" Then
                    txt_filepath.Text = My.Application.Info.DirectoryPath & "\eTimeTrackLite1.mdb"
                End If
            ElseIf database = "MS SQL Server" Then
                txt_DatabaseServer.Text = dbServer
                ' For SQL Server, the database name is read from the filepath slot of the stored
                ' settings.
                txt_DatabaseName.Text = filepath
                txt_DatabaseUserName.Text = userName
                txt_SQLPassword.Text = password
                ' Setting this fires the authentication handler, so the credential boxes are
                ' enabled to match the stored type.
                drp_AuthenticationType.SelectedItem = sqlServerAuthentication
            ElseIf database = "Oracle" Then
                ' For Oracle, the host is read from the same dbServer slot that SQL Server uses
                ' for its server name.
                txt_Host.Text = dbServer
                txt_Username.Text = userName
                txt_OraclePassword.Text = password
                Txt_Port.Text = oracleport
                txt_Service.Text = oracleservice

            End If
        End If

    End Sub

    Private Sub drp_dataType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles drp_dataType.SelectedIndexChanged
        SelectedProvider = drp_dataType.SelectedItem
        ' Access needs one short panel, so the group box is 140 high, the buttons sit at y 160 and
        ' the form is 235 high. SQL Server and Oracle both use 205, 212 and 290. In every branch
        ' exactly one provider panel is left visible.
        If drp_dataType.SelectedItem = "MS Access" Then
            GroupBox1.Size = New Size(GroupBox1.Size.Width, 140)
            pnl_buttons.Location = New Point(pnl_buttons.Location.X, 160)
            Me.Size = New Size(Me.Size.Width, 235)
            pnl_MsAccess.Visible = True
            pnl_SqlServer.Visible = False
            Pnl_Oracle10g.Visible = False

        ElseIf drp_dataType.SelectedItem = "MS SQL Server" Then
            GroupBox1.Size = New Size(GroupBox1.Size.Width, 205)
            pnl_buttons.Location = New Point(pnl_buttons.Location.X, 212)
            Me.Size = New Size(Me.Size.Width, 290)
            pnl_MsAccess.Visible = False
            pnl_SqlServer.Visible = True
            Pnl_Oracle10g.Visible = False
        ElseIf drp_dataType.SelectedItem = "Oracle" Then
            GroupBox1.Size = New Size(GroupBox1.Size.Width, 205)
            pnl_buttons.Location = New Point(pnl_buttons.Location.X, 212)
            Me.Size = New Size(Me.Size.Width, 290)
            pnl_MsAccess.Visible = False
            pnl_SqlServer.Visible = False
            Pnl_Oracle10g.Visible = True
            ' This puts the Oracle panel above any sibling controls that share its area.
            Pnl_Oracle10g.BringToFront()
        End If
    End Sub

    Private Sub drp_AuthenticationType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles drp_AuthenticationType.SelectedIndexChanged
        ' Only the exact text "Windows Authentication" disables the credential boxes. Any other
        ' choice enables them.
        If drp_AuthenticationType.SelectedItem = "Windows Authentication" Then
            txt_DatabaseUserName.Enabled = False
            txt_SQLPassword.Enabled = False
        Else
            txt_DatabaseUserName.Enabled = True
            txt_SQLPassword.Enabled = True
        End If
    End Sub

End Class

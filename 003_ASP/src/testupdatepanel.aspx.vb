Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Threading

Partial Public Class TestUpdatePanel
    Inherits System.Web.UI.Page

    Protected Shared inProcess As Boolean = False
    Protected Shared processComplete As Boolean = False
    Protected Shared content As String
    Protected Shared processCompleteMsg As String = "Finished Processing."

    Protected Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click

        processComplete = False
        Button1.Enabled = False
        Timer1.Enabled = True

        ' Start a long running process  
        Dim work As New ThreadStart(AddressOf ProcessRecords)
        Dim thread As New Thread(work)
        thread.Start()
    End Sub

    Protected Sub ProcessRecords()
        inProcess = True
        Dim counter As Integer = 10
        For index As Integer = counter To 1 Step -1

            ' Put some long running task here. Here I am simply simulating long running process; by sleeping for 1 sec  
            Thread.Sleep(1000)

            ' Set the message content  
            content = (index * 75).ToString()
        Next
        processComplete = True
        ' Set the message content for the last time; as we wont be invoking this method again  
        content = processCompleteMsg
    End Sub

    Protected Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs)
        If inProcess Then
            ' update the content on the page  
            ' content along with complete/not finished msg  
            lable1.Text = content
        End If

        Dim endMsgLen As Integer = processCompleteMsg.Length

        ' Check if the message is the end msg as set in processComplete method  
        If processComplete Then

            ' Check if the endMsg string is perfectly matching with the ending string of the content  
            If lable1.Text.EndsWith(processCompleteMsg) Then
                ' Stop the status update  
                inProcess = False

                ' Stop the timer  
                Timer1.Enabled = False

                ' Activate the go button for the next operation  
                Button1.Enabled = True
            End If
        End If
    End Sub
End Class

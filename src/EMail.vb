' Opens the user's default mail program through a mailto link with an optional subject and body,
' and reports failures in a message box. The shorter Start overloads pass empty strings on to the
' three-argument version. A Win32Exception from launching the link leads to a localized "no e-mail
' client" notice. Any other error shows its own message.
Imports System.Diagnostics
Imports System.ComponentModel

Public Class EMail

    Private Shared Sub Msg_NoEmailClient()
        Dim newLine As String = Environment.NewLine
        Dim part_1 As String = My.Resources.Msg_NoEmailClient_1
        Dim part_2 As String = My.Resources.Msg_NoEmailClient_2
        Dim part_3 As String = My.Resources.Msg_NoEmailClient_3
        Dim caption As String = String.Format(My.Resources.Msg_NoEmailClient_0, Application.ProductName)

        Try
            ' Placeholder {0} is the newline and {1} to {3} are the three resource texts, so the
            ' parts appear on separate lines under a caption that carries the product name.
            MessageBox.Show(String.Format("{1}{0}{2}{0}{3}", newLine, part_1, part_2, part_3), caption, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Catch ex As Exception
            ' A failure to show the notice is only written to debug output, and only while a
            ' debugger is attached.
            If Debugger.IsAttached Then
                Debug.WriteLine("Msg_NoEmailClient()" & newLine & ex.Message)
            End If
        End Try
    End Sub

#Region " Start Process "

    Public Shared Sub Start(ByVal emailAddress As String)
        EMail.Start(emailAddress, String.Empty, String.Empty)
    End Sub

    Public Shared Sub Start(ByVal emailAddress As String, ByVal subject As String)
        EMail.Start(emailAddress, subject, String.Empty)
    End Sub

    Public Shared Sub Start(ByVal emailAddress As String, ByVal subject As String, ByVal body As String)
        Try
            Process.Start(String.Format("mailto:{0}?subject={1}&Body={2}", emailAddress, subject, body))

        Catch ex As Win32Exception
            Msg_NoEmailClient()

        Catch ex As Exception
            MessageBox.Show(ex.Message, Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
    End Sub

#End Region

End Class

' Fills the About form's labels from the running application at construction and, on request,
' checks a web endpoint for a newer release. The check sends the current version, reads the reply
' line by line as key=value pairs, and then compares the reported version with the local one
' before showing the outcome. The link label hands its own text to the system shell.
Option Strict Off
Option Explicit On 
Imports System.Windows.Forms
Imports System.IO
Imports System.Text

Namespace Game
Public Class FormAbout

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call

        Version.Text = Application.ProductVersion
        Copyright.Text = Application.CompanyName
        ' The executable file's creation time serves as the build date, so copying or reinstalling
        ' the file changes what is shown.
        BuildDate.Text = File.GetCreationTime(Application.ExecutablePath).ToShortDateString
        FwVersion.Text = Environment.Version.ToString
    End Sub

    Private Sub ButtonCheck_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonCheck.Click
        ' The local version is sent as a query value so the endpoint sees which release is asking.
        Dim strUrl As String = "http://www.puzzle-site.example/versioncheck.php?vn=" & Version.Text
        Dim strVersion As String = String.Empty
        Dim strRelDate As String = String.Empty
        Dim strNotes As String = String.Empty
        Dim objResp As System.Net.WebResponse = Nothing
        Try
            Dim objReq As System.Net.WebRequest
            objReq = System.Net.WebRequest.Create(strUrl)
            objResp = objReq.GetResponse
            Dim objStm As System.IO.Stream = objResp.GetResponseStream
            Dim objEnc As System.Text.Encoding = System.Text.Encoding.GetEncoding("utf-8")
            Dim objRdr As System.IO.StreamReader = New System.IO.StreamReader(objStm, objEnc)
            Dim s As String = objRdr.ReadLine()
            ' Each Substring skips exactly its key's length. Once Notes= has been seen, any later
            ' line matching none of the keys is appended to the notes. Unmatched lines before that
            ' point are dropped.
            Do While (Not s Is Nothing)
                If s.StartsWith("CurrentVersion=") Then
                    strVersion = s.Substring(15)
                ElseIf s.StartsWith("ReleaseDate=") Then
                    strRelDate = s.Substring(12)
                ElseIf s.StartsWith("Notes=") Then
                    strNotes = s.Substring(6)
                ElseIf strNotes.Length > 0 Then
                    strNotes = strNotes & Environment.NewLine & s
                End If
                s = objRdr.ReadLine
            Loop
            objRdr.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Check Latest Version")
            ' The Finally block still closes the response on this early return.
            Return
        Finally
            If Not objResp Is Nothing Then
                objResp.Close()
            End If
        End Try
        ' A reply that reads as a version is compared part by part, a missing part counting as 0.
        Dim FourParts = Function(v As String) String.Join(".", (v & ".0.0.0").Split("."c), 0, 4)
        Dim verLatest As System.Version = Nothing
        Dim verHere As System.Version = Nothing
        ' An empty version means the reply held no CurrentVersion line.
        If strVersion.Length = 0 Then
            MsgBox("Unable to obtain release information. Check your internet connection.", MsgBoxStyle.Exclamation, "Check Latest Version")
        ElseIf (strVersion = Version.Text) OrElse (System.Version.TryParse(FourParts(strVersion), verLatest) AndAlso _
                System.Version.TryParse(FourParts(Version.Text), verHere) AndAlso verLatest <= verHere) Then
            ' Exact text equality counts as current even if parsing would fail. If either parse
            ' fails, control falls through to the newer-version message.
            MsgBox("Your Version of RendaLio is up to date", MsgBoxStyle.Information, "Check Latest Version")
        Else
            MsgBox("A more recent version " & strVersion & " is available for download since " & _
                   strRelDate & "." & Environment.NewLine & "Notes:" & Environment.NewLine & strNotes, _
                   MsgBoxStyle.Information, "Check Latest Version")
        End If
    End Sub

    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        'Start browser
        Try
            ' The link's display text doubles as the target passed to the shell.
            System.Diagnostics.Process.Start(LinkLabel1.Text)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Browser Error")
        End Try
    End Sub

End Class
End Namespace

' Shows the user which parts will and will not be exported and lets them pick a country and an
' .mdx target path. All captions are localized through MDMessages before the caller's data fills
' the controls.
Option Explicit On

Imports System
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.IO

Public Class FormExportFile

    Public Sub New(ByVal networkName As String, ByVal textToExport As String, ByVal textNotToExport As String, ByVal dwgName As String)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        Dim CurrentDir As String = System.IO.Directory.GetCurrentDirectory
        ' Adds a trailing separator so the path joins cleanly, e.g. C:\Work with dwgName "site"
        ' gives C:\Work\site.mdx.
        If Not CurrentDir.EndsWith("\") Then
            CurrentDir = CurrentDir & "\"
        End If

        TxtFileName.Text = CurrentDir & dwgName & ".mdx"

        ' Localization of form
        Me.Text = MDMessages.GetMsg(2000)
        GrpPreProcessed.Text = MDMessages.GetMsg(2001)
        LabNetworkName.Text = MDMessages.GetMsg(2002)
        LabPartsToExport.Text = MDMessages.GetMsg(2003)
        LabPartsNotExported.Text = MDMessages.GetMsg(2004)
        LabFileName.Text = MDMessages.GetMsg(2005)
        LabCountry.Text = MDMessages.GetMsg(2006)

        'Add any initialization after the InitializeComponent() call.
        LabNetworkName.Text &= networkName
        TxtPartsToExport.Text = textToExport
        TxtPartsNotToExport.Text = textNotToExport
        ' Preselects the first country, which requires the combo box to hold at least one item.
        CmbCountry.SelectedIndex = 0

        BtnOK.Focus()

    End Sub

    Private Sub BtnFileName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnFileName.Click

        Dim FileBrowse As New SaveFileDialog()

        FileBrowse.Title = MDMessages.GetMsg(2007)
        FileBrowse.Filter = MDMessages.GetMsg(2008)

        ' If the dialog rejects the current text as a preset name, the error is ignored and the
        ' dialog opens without one.
        Try
            FileBrowse.FileName = TxtFileName.Text
        Catch
        End Try

        ' On cancel, the text box keeps its previous path.
        If FileBrowse.ShowDialog() = DialogResult.OK Then
            TxtFileName.Text = FileBrowse.FileName
        End If


    End Sub

    Private Sub FormExportFile_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown

        ' Quick way to close the form regardless of which control has the focus
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If

    End Sub

End Class

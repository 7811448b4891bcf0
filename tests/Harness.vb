Imports System.IO
Imports System.Reflection
Imports AcadHost

''' <summary>
''' Runs the plug-in as the host runs it, and answers its dialogs on screen as a user would.
''' </summary>
Public Module Harness

    Public ReadOnly Folder As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)
    Public ReadOnly Sample As String = Path.Combine(Folder, "Sample.xml")
    Public ReadOnly Branches As String = Path.Combine(Folder, "Branches.xml")

    ''' <summary>Starts the host on the drawing, loads MDLink.dll, types the lines; gives the command line's text.</summary>
    Public Function Run(drawing As String, ParamArray lines As String()) As String
        Dim output As New StringWriter()
        Dim input As String = "NETLOAD " & Path.Combine(Folder, "MDLink.dll") & vbLf & String.Join(vbLf, lines) & vbLf
        Host.Run(drawing, New StringReader(input), output)
        Return output.ToString()
    End Function

    Public Function TempFile(extension As String) As String
        Return Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & extension)
    End Function

    Public Function Find(Of T As Control)(form As Form, name As String) As T
        Return CType(form.Controls.Find(name, True).Single(), T)
    End Function

    Public Sub Click(form As Form, name As String)
        Find(Of Button)(form, name).PerformClick()
    End Sub

    ''' <summary>Raises the key on the form, as a key pressed with any of its controls focused does under KeyPreview.</summary>
    Public Sub Press(form As Form, key As Keys)
        form.GetType().GetMethod("OnKeyDown", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(form, {New KeyEventArgs(key)})
    End Sub

    ''' <summary>Closes a message box with OK.</summary>
    Public Sub OK(form As Form)
        form.DialogResult = DialogResult.OK
    End Sub

    ''' <summary>Runs MDEXPORTFILE: picks the network from the list, takes the file name, answers OK to each message.
    ''' The report, where asked for, gets the selected network's label and the lines of the two lists.</summary>
    Public Function Export(drawing As String, network As String, fileName As String, Optional report As List(Of String()) = Nothing) As List(Of String)
        Using dialogs As New Dialogs(Sub(form)
                                         Select Case form.Name
                                             Case "FormSelectNetwork"
                                                 Find(Of ComboBox)(form, "ComboNetworkList").SelectedItem = network
                                                 Click(form, "Button2")
                                             Case "FormExportFile"
                                                 report?.AddRange({New String() {Find(Of Label)(form, "LabNetworkName").Text}, Find(Of TextBox)(form, "TxtPartsToExport").Lines, Find(Of TextBox)(form, "TxtPartsNotToExport").Lines})
                                                 Find(Of TextBox)(form, "TxtFileName").Text = fileName
                                                 Click(form, "BtnOK")
                                             Case Else
                                                 OK(form)
                                         End Select
                                     End Sub)
            Run(drawing, "MDEXPORTFILE")
            Return dialogs.Shown
        End Using
    End Function

    ''' <summary>A drawing element (Pipe or Structure) by its name.</summary>
    Public Function Part(drawing As String, name As String) As XElement
        Return XDocument.Load(drawing).Descendants().Single(Function(e) e.@Name = name AndAlso e.Name <> "Network")
    End Function

    ''' <summary>The structure at the pipe element's Start or End.</summary>
    Public Function Joined(drawing As String, pipe As XElement, joint As String) As XElement
        Return XDocument.Load(drawing).Descendants("Structure").Single(Function(s) s.@Handle = pipe.Attribute(joint).Value)
    End Function

    Public Function Number(element As XElement, name As String, Optional index As Integer = 0) As Double
        Return Double.Parse(element.Attribute(name).Value.Split(","c)(index), Globalization.CultureInfo.InvariantCulture)
    End Function

End Module

''' <summary>
''' Answers the dialogs that appear while it lives, as a user would: each new dialog on screen is
''' handed to the answer, which runs from the dialog's own message loop.
''' </summary>
Public NotInheritable Class Dialogs
    Implements IDisposable

    Private ReadOnly answer As Action(Of Form)
    Private ReadOnly answered As New HashSet(Of Form)
    Private ReadOnly timer As New Timer() With {.Interval = 50}
    ''' <summary>Each dialog that appeared, in turn: a message box's text, else the title.</summary>
    Public ReadOnly Shown As New List(Of String)

    Public Sub New(answer As Action(Of Form))
        Me.answer = answer
        AddHandler timer.Tick, AddressOf Tick
        timer.Start()
    End Sub

    Private Sub Tick(sender As Object, e As EventArgs)
        For Each form As Form In Application.OpenForms.Cast(Of Form).ToList()
            If form.Visible AndAlso answered.Add(form) Then
                Dim message As FieldInfo = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Shown.Add(If(message Is Nothing, form.Text, CStr(message.GetValue(form))))
                form.BeginInvoke(New Action(Sub()
                                                Try
                                                    answer(form)
                                                Catch ex As Exception
                                                    Shown.Add("Answer failed: " & ex.Message)
                                                    form.Close()
                                                End Try
                                            End Sub))
            End If
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        timer.Dispose()
    End Sub

End Class

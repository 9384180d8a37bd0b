Imports System.IO
Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Runs Form1 as the program starts it (My.Application's OnCreateMainForm) on a UI thread of its
''' own, in a new working directory, and answers its modal dialogs as a person would.
''' </summary>
Public Class FormHost
    Public ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "iac_test_" & Guid.NewGuid().ToString("N"))
    Public Form As Form1
    ''' <summary>Texts of the message boxes answered so far.</summary>
    Public ReadOnly Messages As New List(Of String)
    Private ReadOnly answers As New Queue(Of Action(Of Form))
    Private timer As Windows.Forms.Timer

    Public Shared Sub Run(body As Action(Of FormHost), Optional dir As String = Nothing)
        Dim host As New FormHost()
        If dir IsNot Nothing Then host = New FormHost(dir)
        Directory.CreateDirectory(host.Dir)
        Dim err As Exception = Nothing
        Dim t As New Thread(Sub()
                                Try
                                    Directory.SetCurrentDirectory(host.Dir)
                                    host.Start()
                                    Try
                                        body(host)
                                    Finally
                                        host.timer.Dispose()
                                        host.Form.Dispose()
                                    End Try
                                Catch ex As Exception
                                    err = ex
                                End Try
                            End Sub)
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        t.Join()
        If err IsNot Nothing Then Throw New Exception(err.Message, err)
    End Sub

    Private Sub New()
    End Sub

    Private Sub New(dir As String)
        Me.Dir = dir
    End Sub

    Private Sub Start()
        Dim appType As Type = GetType(Form1).Assembly.GetType("ImageAvgColor.My.MyApplication")
        Dim app As Object = Activator.CreateInstance(appType, True)
        appType.GetMethod("OnCreateMainForm", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(app, Nothing)
        Form = CType(appType.GetProperty("MainForm", BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(app, Nothing), Form1)
        timer = New Windows.Forms.Timer() With {.Interval = 50}
        AddHandler timer.Tick, AddressOf AnswerDialog
        timer.Start()
        Form.Show()
        Application.DoEvents()
    End Sub

    ''' <summary>Queues the answer to the next modal dialog the form opens.</summary>
    Public Sub Expect(answer As Action(Of Form))
        answers.Enqueue(answer)
    End Sub

    Private Sub AnswerDialog(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms
            If f Is Form OrElse Not f.Visible OrElse Not f.Modal Then Continue For
            Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
            If text IsNot Nothing Then Messages.Add(CStr(text.GetValue(f)))
            If answers.Count = 0 Then
                Messages.Add("unexpected dialog")
                f.DialogResult = DialogResult.Cancel
            Else
                answers.Dequeue()(f)
            End If
            Exit For
        Next
    End Sub

    ''' <summary>An answer that presses the message box button of that result.</summary>
    Public Shared Function Press(result As DialogResult) As Action(Of Form)
        Return Sub(f) f.DialogResult = result
    End Function

    ''' <summary>An answer that types a file name into a file dialog and presses Open or Save.</summary>
    Public Shared Function ChooseFile(fileName As String) As Action(Of Form)
        Return Sub(f)
                   ' Mono's file dialog deadlocks when it closes while its thumbnail thread still
                   ' works: let that thread finish first, as a person's pause would.
                   For i As Integer = 1 To 40
                       Application.DoEvents()
                       Thread.Sleep(25)
                   Next
                   Dim owner As Object = Field(f, "owner")
                   CType(Field(owner, "fileNameComboBox"), ComboBox).Text = fileName
                   CType(Field(owner, "openSaveButton"), Button).PerformClick()
               End Sub
    End Function

    ''' <summary>An answer that picks a folder in a folder dialog and presses OK.</summary>
    Public Shared Function ChooseFolder(folder As String) As Action(Of Form)
        Return Sub(f)
                   Dim owner As Object = Field(f, "owner")
                   owner.GetType().GetField("selectedPath", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(owner, folder)
                   CType(Field(owner, "okButton"), Button).PerformClick()
               End Sub
    End Function

    Public Shared Function Field(obj As Object, name As String) As Object
        Dim t As Type = obj.GetType()
        Do
            Dim fi As FieldInfo = t.GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If fi IsNot Nothing Then Return fi.GetValue(obj)
            t = t.BaseType
        Loop
    End Function

    Public Function Ctl(Of T As Control)(name As String) As T
        Return CType(Form.Controls.Find(name, True)(0), T)
    End Function

    Public Sub Click(name As String)
        Ctl(Of Button)(name).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Raises a protected On... event method of a control, as the mouse or a link does.</summary>
    Public Sub Raise(name As String, method As String, e As EventArgs)
        Dim c As Control = Ctl(Of Control)(name)
        c.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, New Object() {e})
        Application.DoEvents()
    End Sub

    ''' <summary>Keeps the form's messages flowing until cond holds.</summary>
    Public Sub WaitUntil(cond As Func(Of Boolean), Optional seconds As Integer = 120)
        Dim limit As Date = Date.Now.AddSeconds(seconds)
        While Not cond()
            If Date.Now > limit Then Throw New TimeoutException("condition not met")
            Application.DoEvents()
            Thread.Sleep(5)
        End While
    End Sub

    ''' <summary>Builds the palette of a photo folder with Button2 and waits for its worker.</summary>
    Public Sub BuildPalette(folder As String)
        Ctl(Of TextBox)("TextBox3").Text = folder
        Click("Button2")
        WaitUntil(Function() Not Ctl(Of CheckBox)("CheckBox11").Checked)
    End Sub

    ''' <summary>Loads a source picture with Button13, builds the mosaic with Button15 and waits.</summary>
    Public Sub BuildMosaic(source As String)
        Ctl(Of TextBox)("TextBox4").Text = source
        Click("Button13")
        Click("Button15")
        WaitUntil(Function() Not Ctl(Of CheckBox)("CheckBox10").Checked)
    End Sub

    ''' <summary>Writes one solid-colour photo a.jpg, b.jpg, ... per colour into dir/photos and returns that folder.</summary>
    Public Shared Function WritePhotos(dir As String, ParamArray colours() As Color) As String
        Dim folder As String = Path.Combine(dir, "photos")
        For i As Integer = 0 To colours.Length - 1
            WritePhoto(Path.Combine(folder, ChrW(AscW("a"c) + i) & ".jpg"), colours(i))
        Next
        Return folder
    End Function

    ''' <summary>Writes a solid-colour JPEG photo.</summary>
    Public Shared Sub WritePhoto(fileName As String, c As Color, Optional w As Integer = 40, Optional h As Integer = 30)
        WritePicture(fileName, Imaging.ImageFormat.Jpeg, w, h, c)
    End Sub

    ''' <summary>Writes a picture of vertical stripes, one colour each, from left to right.</summary>
    Public Shared Sub WritePicture(fileName As String, format As Imaging.ImageFormat, w As Integer, h As Integer, ParamArray stripes() As Color)
        Directory.CreateDirectory(Path.GetDirectoryName(fileName))
        Using bmp As New Bitmap(w, h)
            Using g As Graphics = Graphics.FromImage(bmp)
                For i As Integer = 0 To stripes.Length - 1
                    Using b As New SolidBrush(stripes(i))
                        g.FillRectangle(b, w * i \ stripes.Length, 0, w, h)
                    End Using
                Next
            End Using
            bmp.Save(fileName, format)
        End Using
    End Sub
End Class

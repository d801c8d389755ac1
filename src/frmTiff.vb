' Plays the pages of a multi-page TIFF as an animation in a picture box, driven by Open, Play,
' Pause, Stop, Set Delay and Resize menu items. Opening a file loads a TiffImage and shows its
' first page. Play starts a background thread that walks the pages, hands each one to the UI
' thread through Invoke, and sleeps for the image's delay between pages. The thread and the menu
' handlers share the PausePlayer and StopPlayer flags, which the thread polls after each page.
' Delay, size multiplier and window bounds live in stTif_settings, read from settings.dat on Load
' and written back on closing.
Imports System.Threading
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices

Public Class frmTiff
    ''' <summary>
    ''' The open image; it stays Nothing until a file has been opened, and while it is Nothing, Play
    ''' and Set Delay do nothing.
    ''' </summary>
    Dim tiff As TiffImage
    ''' <summary>
    ''' Set by the FileOk handler and cleared before the dialog is shown, so tsiOpen_Click can tell
    ''' whether the dialog produced a loaded image.
    ''' </summary>
    Dim PlayOK As Boolean
    ''' <summary>
    ''' Written on the UI thread and polled by the playback thread after every page.
    ''' </summary>
    Dim PausePlayer As Boolean
    Dim StopPlayer As Boolean
    Dim thrPlay As Thread
    ''' <summary>
    ''' The Pause button's own back colour, captured on Load and restored whenever a pause ends or
    ''' playback restarts; Red marks the paused state.
    ''' </summary>
    Dim clrPause As Color

    'structure to hold our settings
    Public Structure Tif_settings
        ''' <summary>
        ''' Milliseconds between pages, applied to each newly opened image.
        ''' </summary>
        Public delay As Integer
        ''' <summary>
        ''' Multiplier last used by Resize, offered as the default in its prompt.
        ''' </summary>
        Public size As Single
        Public top As Integer
        Public left As Integer
        Public width As Integer
        Public height As Integer
        Public Sub New(ByVal delay As Integer, ByVal size As Single, ByVal top As Integer, ByVal left As Integer, ByVal width As Integer, ByVal height As Integer)
            Me.delay = delay
            Me.size = size
            Me.top = top
            Me.left = left
            Me.width = width
            Me.height = height
        End Sub
    End Structure
    ''' <summary>
    ''' Holds the values read from settings.dat; these fields are saved again on closing.
    ''' </summary>
    Dim stTif_settings As Tif_settings

    'delegates are used to change the GUI from another thread....
    Private Delegate Sub dlSET_IMAGE(ByVal img As Image, ByVal frameNumber As Integer)
    Private Delegate Sub dlRESET_MENU()

    'Lock gui updates....
    Private Declare Function LockWindowUpdate Lib "user32" (ByVal hwnd As Integer) As Boolean

    ''' <summary>
    ''' Runs only when the user confirms a file. If the TiffImage constructor throws, PlayOK stays
    ''' False and tsiOpen_Click resets the caption.
    ''' </summary>
    Private Sub dlgOpenTiff_FileOk(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles dlgOpenTiff.FileOk
        Try
            Dim st As String

            'stop any animation....
            If tiff IsNot Nothing Then StopPlayer = True
            st = dlgOpenTiff.FileName
            tiff = New TiffImage(st)
            PlayOK = True
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Exclamation, "Error....")
        End Try
    End Sub
    Private Sub tsiPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsiPlay.Click
        Try
            'start animation, else restart....
            If tiff Is Nothing Then Exit Sub
            ' The empty Then branch lets a never-started thread fall through; a live thread means
            ' playback is already running, so a second click does nothing.
            If thrPlay Is Nothing Then
            ElseIf thrPlay.IsAlive Or thrPlay.ThreadState = ThreadState.Running Or thrPlay.ThreadState = ThreadState.WaitSleepJoin Then
                Exit Sub
            End If
            ' Both flags are cleared before starting, so a pause or stop left over from a previous
            ' run does not end the new thread after its first page.
            tsiPause.BackColor = clrPause
            PausePlayer = False
            StopPlayer = False
            'New thread...
            thrPlay = New Thread(AddressOf PLAY_ANIMATION)
            ' As a background thread it does not keep the process alive once the form has closed.
            thrPlay.IsBackground = True
            thrPlay.Priority = ThreadPriority.Normal
            thrPlay.Start()
            ' Play stays disabled until RESET_MENU runs from the thread's Finally block.
            tsiPlay.Enabled = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Exclamation, "Error....")
        End Try
    End Sub
    ''' <summary>
    ''' Plays the pages once and then ends; for example, 5 pages at 1000 ms take about 5 seconds.
    ''' Invoke blocks until SET_IMAGE has finished on the UI thread.
    ''' </summary>
    Private Sub PLAY_ANIMATION()
        Dim x As Integer

        Try
            For x = 0 To tiff.PageCount - 1
                'show each page using the delay from the settings....
                Me.Invoke(New dlSET_IMAGE(AddressOf SET_IMAGE), tiff.GetSpecificPage(x), x)
                Thread.Sleep(tiff.delay)
                ' The checks come after the sleep, so Stop or Pause takes effect up to one delay
                ' after the click.
                If StopPlayer = True Then Exit Sub
                If PausePlayer = True Then
                    ' While paused, it polls every 200 ms so that Stop can still end the thread.
                    Do While PausePlayer = True
                        Thread.Sleep(200)
                        If StopPlayer = True Then Exit Sub
                    Loop
                End If
            Next x
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Exclamation, "Error....")
        Finally
            'thread is dead, reset the menu....
            Try
                ' Invoke can throw if the form has already gone, and the empty Catch swallows
                ' that.
                Me.Invoke(New dlRESET_MENU(AddressOf RESET_MENU))
            Catch
            End Try
        End Try
    End Sub
    Private Sub RESET_MENU()
        Try
            tsiPause.BackColor = clrPause
            tsiPlay.Enabled = True
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread through Invoke. LockWindowUpdate suspends redrawing while the
    ''' background image is swapped and is released with zero at the end.
    ''' </summary>
    Private Sub SET_IMAGE(ByVal img As Image, ByVal frameNumber As Integer)
        Dim st As String

        Try
            'I use the picturebox control to draw the image as in some cases
            'the image was not displaying correctly....
            'this does the trick and very fast!
            LockWindowUpdate(pctTiff.Handle)
            pctTiff.BackgroundImage = img
            img = New Bitmap(1, 1)
            img.Dispose()
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
            ' frameNumber is zero-based, so page 0 shows as "Frame 1".
            st = "Frame " & (frameNumber + 1).ToString & ", File: " & tiff.FileName
            Me.Text = st
            LockWindowUpdate(IntPtr.Zero)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Exclamation, "Error....")
        End Try
    End Sub
    Private Sub tsiOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsiOpen.Click
        Try
            ' Cleared first so that a cancelled dialog leaves the caption as "Tiff Player".
            PlayOK = False
            If thrPlay IsNot Nothing Then
                ' Opening is refused while the playback thread is alive, so the user must stop
                ' playback or let it finish.
                If thrPlay.IsAlive Or thrPlay.ThreadState = ThreadState.Running Or thrPlay.ThreadState = ThreadState.WaitSleepJoin Then Exit Sub
            End If
            dlgOpenTiff.ShowDialog()
            If PlayOK = True Then
                'Load image....
                Me.Text = "Tiff Player (File: " & tiff.FileName & " frame 1)"
                pctTiff.BackgroundImage = tiff.GetSpecificPage(0)
                ' The new image picks up the saved delay that PLAY_ANIMATION sleeps on.
                tiff.delay = stTif_settings.delay
            Else
                Me.Text = "Tiff Player"
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Exclamation, "Error....")
        End Try
    End Sub
    Private Sub tsiSetDelay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsiSetDelay.Click
        Dim st As String
        Dim delay As Integer

        Try
            If tiff Is Nothing Then Exit Sub
            ' Resyncs the image with the saved delay so the prompt shows the current setting.
            tiff.delay = stTif_settings.delay
            st = InputBox("Please enter a delay in milliseconds i.e. 1000 = 1 second", "Animation delay", tiff.delay)
            ' Val reads the leading number, so "1500ms" gives 1500 and "abc" gives 0. A result of
            ' 0 or less keeps the old delay.
            delay = Val(st)
            If delay > 0 Then tiff.delay = delay
            ' Stored back so it is saved on close and applied to the next opened file.
            stTif_settings.delay = tiff.delay
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Exclamation, "Error....")
        End Try
    End Sub
    ''' <summary>
    ''' A click while paused resumes. Otherwise the player pauses only if the playback thread is
    ''' alive.
    ''' </summary>
    Private Sub tsiPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsiPause.Click
        Try
            'resume......
            If PausePlayer = True Then
                tsiPause.BackColor = clrPause
                PausePlayer = False
                Exit Sub
            End If

            If thrPlay Is Nothing Then
            ElseIf thrPlay.IsAlive Or thrPlay.ThreadState = ThreadState.Running Or thrPlay.ThreadState = ThreadState.WaitSleepJoin Then
                tsiPause.BackColor = Color.Red
                PausePlayer = True
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Exclamation, "Error....")
        End Try
    End Sub
    Private Sub tsiStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsiStop.Click
        Try
            ' Acts as a toggle: if StopPlayer is already set, the click clears it instead of
            ' setting it again.
            If StopPlayer = True Then StopPlayer = False : Exit Sub
            StopPlayer = True
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Exclamation, "Error....")
        End Try
    End Sub
    Private Sub frmTiff_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            ' The running thread sees this at its next check and exits.
            StopPlayer = True
            SAVE_SETTINGS()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Exclamation, "Error....")
        End Try
    End Sub
    Private Sub frmTiff_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' Captured before anything can turn the button red.
            clrPause = tsiPause.BackColor
            LOAD_SETTINGS()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Exclamation, "Error....")
        End Try
    End Sub
    ''' <summary>
    ''' Reads six lines in the order SAVE_SETTINGS writes them: delay, size, top, left, width,
    ''' height. A missing or non-numeric line throws on its implicit conversion, which shows a
    ''' message and leaves the window bounds unchanged.
    ''' </summary>
    Private Sub LOAD_SETTINGS()
        Dim st As String = AppDomain.CurrentDomain.BaseDirectory & "settings.dat"
        Dim reader As IO.StreamReader
        Dim stream As IO.Stream

        Try
            If IO.File.Exists(st) = True Then
                stream = IO.File.OpenRead(st)
                reader = New IO.StreamReader(stream, System.Text.Encoding.Default)
                reader.BaseStream.Seek(0, IO.SeekOrigin.Begin)
                stTif_settings.delay = reader.ReadLine
                stTif_settings.size = reader.ReadLine
                stTif_settings.top = reader.ReadLine
                stTif_settings.left = reader.ReadLine
                stTif_settings.width = reader.ReadLine
                stTif_settings.height = reader.ReadLine
                reader.Close()
                reader = Nothing
                stream = Nothing
                ' Applied only when the file was read, so a first start keeps the designer's size.
                Me.Top = stTif_settings.top
                Me.Left = stTif_settings.left
                Me.Width = stTif_settings.width
                Me.Height = stTif_settings.height
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Exclamation, "Error....")
        End Try
    End Sub
    Private Sub SAVE_SETTINGS()
        Dim st As String
        Dim s As String

        Try
            ' The delay is taken from the image only when a page is displayed; otherwise the
            ' stored value is kept.
            If Not pctTiff.BackgroundImage Is Nothing Then stTif_settings.delay = tiff.delay
            If WindowState = FormWindowState.Minimized Then
                'we don't want to save the window
                'as minimized....
                s = stTif_settings.delay.ToString & vbCrLf
                s = s & stTif_settings.size.ToString & vbCrLf
                ' These are the bounds read from settings.dat at startup.
                s = s & stTif_settings.top.ToString & vbCrLf
                s = s & stTif_settings.left.ToString & vbCrLf
                s = s & stTif_settings.width.ToString & vbCrLf
                s = s & stTif_settings.height.ToString
            Else
                s = stTif_settings.delay.ToString & vbCrLf
                s = s & stTif_settings.size.ToString & vbCrLf
                s = s & Me.Top.ToString & vbCrLf
                s = s & Me.Left.ToString & vbCrLf
                s = s & Me.Width.ToString & vbCrLf
                s = s & Me.Height.ToString
            End If
            st = AppDomain.CurrentDomain.BaseDirectory & "settings.dat"
            ' WriteAllText replaces the whole file on each close.
            IO.File.WriteAllText(st, s)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Exclamation, "Error....")
        End Try
    End Sub
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Try
            StopPlayer = True
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Exclamation, "Error....")
        End Try
    End Sub
    ''' <summary>
    ''' Sizes the form to a multiple of the displayed page's pixel size. A maximized window is
    ''' restored first so that the new size applies to the normal window.
    ''' </summary>
    Private Sub mnuResize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuResize.Click
        Dim st As String
        Dim siz As Single

        Try
            If pctTiff.BackgroundImage Is Nothing Then Exit Sub
            If WindowState = FormWindowState.Maximized Then WindowState = FormWindowState.Normal

            st = InputBox("Please enter a size multiplier between 1 and 20 i.e. 2 = 2x image size", "Fit Window to image", stTif_settings.size)
            siz = Val(st)
            ' "0", a negative number, "abc" or anything above 20 falls back to 1. For example, a
            ' 200 px wide image at 2 gives a 400 px window.
            If siz <= 0 Then siz = 1
            If siz > 20 Then siz = 1
            ' The Single product is converted to Integer when assigned to Width and Height.
            Me.Width = pctTiff.BackgroundImage.Width * siz
            Me.Height = pctTiff.BackgroundImage.Height * siz
            ' Remembered as the default for the next prompt and saved on close.
            stTif_settings.size = siz
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Exclamation, "Error....")
        End Try
    End Sub
End Class

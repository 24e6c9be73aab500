Imports System.Globalization
Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

''' <summary>
''' The main window with a temporary folder as the current directory, where the patches look for
''' their game file. Needs a display (Xvfb).
''' </summary>
Public Class FormTests
    Inherits GameFolderTest

    ''' <summary>
    ''' Field initializers run before the constructor body, so this holds the working directory from
    ''' before the switch to Folder, and Dispose puts it back.
    ''' </summary>
    Private ReadOnly m_Directory As String = Environment.CurrentDirectory
    ''' <summary>
    ''' Saved because the German test changes the UI culture of the test thread, and later tests on
    ''' that thread would otherwise see German text.
    ''' </summary>
    Private ReadOnly m_Culture As CultureInfo = Thread.CurrentThread.CurrentUICulture

    Public Sub New()
        ' Folder is already created by the base class initializer, so the form's patch search
        ' starts in an existing, empty directory.
        Environment.CurrentDirectory = Folder
    End Sub

    Public Overrides Sub Dispose()
        ' The directory is restored before MyBase.Dispose deletes Folder, so the folder is no
        ' longer current when it is removed.
        Environment.CurrentDirectory = m_Directory
        Thread.CurrentThread.CurrentUICulture = m_Culture
        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Show raises Load, so the tests can read the patch list and status label as soon as this
    ''' returns.
    ''' </summary>
    Private Shared Function ShowMain() As frmMain
        Dim form As New frmMain()
        form.Show()
        Return form
    End Function

    <Fact>
    Public Sub ListsThePatchThatFitsTheGameFile()
        ' Writes the check spans and the four original bytes at BA61F, so exactly one entry is
        ' expected in the list, with its status reported as not active.
        WriteGame(Path.Combine(Folder, "gamemd.exe"), "BA61B:8A44241C BA623:8B5620 BA61F:3C01750A")
        Using form As frmMain = ShowMain()
            Assert.Equal({"Yuri's Revenge (version 1.001) - Faster Graphics"}, form.cboPatches.Items.Cast(Of Object).Select(Function(item) item.ToString()))
            Assert.Equal("This patch is currently not active.", form.lblStatus.Text)
        End Using
    End Sub

    <Fact>
    Public Sub EmptyFolderShowsNoPatch()
        ' Nothing is written to Folder, so no game file is found.
        Using form As frmMain = ShowMain()
            Assert.Empty(form.cboPatches.Items)
            Assert.StartsWith("No patch applicable.", form.lblStatus.Text)
        End Using
    End Sub

    <Fact>
    Public Sub GermanUiCultureShowsGermanStatus()
        ' Only the status text is checked; Dispose resets the culture afterwards.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo("de-DE")
        Using form As frmMain = ShowMain()
            Assert.StartsWith("Kein Patch anwendbar.", form.lblStatus.Text)
        End Using
    End Sub

    <Fact>
    Public Sub AboutLinkShowsTheVersionUntilOk()
        Dim version As String = Nothing
        ' A Windows Forms timer ticks on the UI thread, and the modal box's message loop keeps
        ' pumping those ticks while the link handler is blocked.
        Using form As frmMain = ShowMain(), timer As New System.Windows.Forms.Timer With {.Interval = 100}
            AddHandler timer.Tick,
                Sub()
                    ' Polls every 100 ms until an about form is open and shown.
                    Dim about As frmAbout = Application.OpenForms.OfType(Of frmAbout)().FirstOrDefault()
                    If about IsNot Nothing AndAlso about.Visible Then
                        ' Read before clicking OK, while the label still belongs to a live form.
                        version = about.lblVersion.Text
                        about.btnOK.PerformClick()
                    End If
                End Sub
            ' Started before the link is invoked, because the invoke blocks until the box closes.
            ' Calling the protected OnLinkClicked by reflection raises LinkClicked as a click on
            ' the first link would, without real input.
            timer.Start()
            ' Returns once OK has closed the modal box.
            GetType(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic Or BindingFlags.Instance).
                Invoke(form.lnkAbout, {New LinkLabelLinkClickedEventArgs(form.lnkAbout.Links(0))})
        End Using
        ' The expected text is built the same way as in frmAbout_Load. If the box was never seen,
        ' version stays Nothing and this fails.
        Assert.Equal("Version " & GetType(frmAbout).Assembly.GetName().Version.ToString(), version)
    End Sub
End Class

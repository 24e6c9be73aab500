''' <summary>
''' Lists the applicable patches in a combo box and lets the user apply or restore the selected one.
''' On load, reflection creates one instance of each non-abstract IPatch type that has a public
''' parameterless constructor. Each instance whose Applies is true goes into the combo box, wrapped
''' in a DataContainer with its display name. UpdateStatus writes the selected patch's state to
''' lblStatus after load, on selection change and after every apply or restore attempt. All texts
''' come from m_Language and m_PatchNames, which the constructor fills in English and overwrites in
''' German for German UI cultures.
''' </summary>
Public Class frmMain
    Private Const ShowAll As Boolean = False
    ''' <summary>
    ''' Keyed by patch type; a type without an entry is listed under its class name at load.
    ''' </summary>
    Private m_PatchNames As New Dictionary(Of Type, String)
    ''' <summary>
    ''' StringDictionary treats keys case-insensitively; every key read later must be set in the
    ''' constructor.
    ''' </summary>
    Private m_Language As New Specialized.StringDictionary

    <DebuggerStepThrough()> _
    Private Class DataContainer(Of T)
        Public ReadOnly Property Value() As T
            Get
                Return m_Value
            End Get
        End Property
        Public ReadOnly Property Text() As String
            Get
                Return m_Text
            End Get
        End Property
        Public Sub New(ByVal value As T)
            m_Value = value
        End Sub
        Public Sub New(ByVal value As T, ByVal text As String)
            Me.New(value)
            m_Text = text
        End Sub
        Public Overrides Function ToString() As String
            Return m_Text
        End Function
        Private m_Value As T
        Private m_Text As String
    End Class

    Public Sub New()
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        Me.InitializeComponent()


        ' Fügen Sie nach dem Aufruf von InitializeComponent() Initialisierungen hinzu.
        Me.Font = SystemFonts.MessageBoxFont

        'English
        m_Language("NOPATCHSELECTED") = "No patch selected."
        m_Language("PATCHNOTAPPLICABLE") = "This patch cannot be applied."
        m_Language("PATCHACTIVE") = "This patch is currently active."
        m_Language("PATCHNOTACTIVE") = "This patch is currently not active."
        m_Language("NOPATCHAPPLICABLE") = "No patch applicable. Please copy the game file (game.exe or gamemd.exe) into this folder first."
        m_Language("PATCHAPPLIED") = "This patch has been applied successfully."
        m_Language("PATCHREMOVED") = "This patch has been removed successfully."
        m_Language("PATCHWRONG") = "This patch does not apply to a file in this folder."

        'patches
        m_PatchNames(GetType(RedAlert2v1006)) = "Red Alert 2 (version 1.006) - Faster Graphics"
        m_PatchNames(GetType(TiberianSunEnglishv203)) = "Tiberian Sun (version 2.03) - Faster Graphics"
        m_PatchNames(GetType(YurisRevengev1001)) = "Yuri's Revenge (version 1.001) - Faster Graphics"

        'German
        If System.Threading.Thread.CurrentThread.CurrentUICulture.Name.StartsWith("de") Then
            m_Language("NOPATCHSELECTED") = "Es wurde kein Patch ausgewählt."
            m_Language("PATCHNOTAPPLICABLE") = "Dieser Patch kann nicht angewendet werden."
            m_Language("PATCHACTIVE") = "Dieser Patch ist momentan aktiviert."
            m_Language("PATCHNOTACTIVE") = "Dieser Patch ist momentan nicht aktiv."
            m_Language("NOPATCHAPPLICABLE") = "Kein Patch anwendbar. Bitte erst Spieldatei (game.exe oder gamemd.exe) in das selbe Verzeichnis kopieren."
            m_Language("PATCHAPPLIED") = "Der Patch wurde erfolgreich angewandt."
            m_Language("PATCHREMOVED") = "Der Patch wurde erfolgreich entfernt."
            m_Language("PATCHWRONG") = "Dieser Patch trifft auf keine Datei im Verzeichnis zu."

            'patches
            m_PatchNames(GetType(RedAlert2v1006)) = "Alarmstufe Rot 2 (Version 1.006) - Schnellere Grafik"
            m_PatchNames(GetType(TiberianSunEnglishv203)) = "Operation: Tiberian Sun (Version 2.03) - Schnellere Grafik"
            m_PatchNames(GetType(YurisRevengev1001)) = "Yuris Rache (Version 1.001) - Schnellere Grafik"
        End If
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        For Each t As Type In Reflection.Assembly.GetExecutingAssembly.GetTypes()
            ' Interfaces are abstract themselves, so IPatch itself is excluded here.
            If Not t.IsAbstract AndAlso t.GetInterfaces.Contains(GetType(Patch.IPatch)) Then
                ' Returns Nothing for types without a public parameterless constructor, which are
                ' then skipped.
                Dim constr As Reflection.ConstructorInfo = t.GetConstructor(Type.EmptyTypes)
                If constr IsNot Nothing Then
                    ' This single instance is reused for every later status check, apply and
                    ' restore.
                    Dim patch As Patch.IPatch = TryCast(constr.Invoke(Nothing), Patch.IPatch)
                    ' Applies is checked only once here, so a patch that stops applying stays
                    ' listed; later checks report it instead.
                    If patch IsNot Nothing AndAlso patch.Applies Then
                        Dim text As String = Nothing
                        ' A patch type with no entry in m_PatchNames is shown under its class name.
                        If Not m_PatchNames.TryGetValue(t, text) Then
                            text = t.Name
                        End If
                        cboPatches.Items.Add(New DataContainer(Of Patch.IPatch)(patch, text))
                    End If
                End If
            End If
        Next
        ' Setting index 0 raises SelectedIndexChanged, which already updates the status.
        If cboPatches.Items.Count > 0 Then
            cboPatches.SelectedIndex = 0
        End If
        ' When the list is empty no selection event fires, so this call shows the message that no
        ' patch is applicable.
        Me.UpdateStatus()
    End Sub

    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Priority: empty list, then no selection, then not applicable, then active or inactive; any
    ''' exception from the patch's properties is shown as its message instead.
    ''' </summary>
    Public Sub UpdateStatus()
        Dim msg As String = m_Language("NOPATCHSELECTED")
        If cboPatches.Items.Count > 0 Then
            Dim patch As Patch.IPatch = GetSelectedPatch()
            If patch IsNot Nothing Then
                Try
                    If Not patch.Applies Then
                        msg = m_Language("PATCHNOTAPPLICABLE")
                    Else
                        If patch.IsPatched Then
                            msg = m_Language("PATCHACTIVE")
                        Else
                            msg = m_Language("PATCHNOTACTIVE")
                        End If
                    End If
                Catch ex As Exception
                    msg = ex.Message
                End Try
            End If
        Else
            msg = m_Language("NOPATCHAPPLICABLE")
        End If
        lblStatus.Text = msg
    End Sub
    Private Function GetSelectedPatch() As Patch.IPatch
        ' SelectedItem is Nothing when nothing is selected, and DirectCast passes Nothing through;
        ' every item is added as DataContainer(Of IPatch) at load.
        Dim container As DataContainer(Of Patch.IPatch) = DirectCast(cboPatches.SelectedItem, DataContainer(Of Patch.IPatch))
        If container IsNot Nothing Then
            Return container.Value
        End If
        Return Nothing
    End Function

    Private Sub cboPatches_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboPatches.SelectedIndexChanged
        Me.UpdateStatus()
    End Sub
    Private Sub ApplyPatch(ByVal patch As Patch.IPatch, ByVal enabled As Boolean)
        If patch IsNot Nothing Then
            Try
                ' Re-checked because the files may have changed since the patch was listed.
                If Not patch.Applies Then
                    MsgBox(m_Language("PATCHWRONG"), MsgBoxStyle.Critical)
                    Exit Sub
                End If

                Dim active As Boolean = patch.IsPatched

                'already equal?
                If active = enabled Then
                    Exit Sub
                End If

                Dim success As Boolean = False
                If enabled Then
                    success = patch.Patch()
                Else
                    success = patch.Restore()
                End If
                ' A False result gives no message box; the refreshed status label shows the
                ' unchanged state.
                If success Then
                    If enabled Then
                        MsgBox(m_Language("PATCHAPPLIED"), MsgBoxStyle.Information)
                    Else
                        MsgBox(m_Language("PATCHREMOVED"), MsgBoxStyle.Information)
                    End If
                End If
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            Finally
                ' Runs on every exit path, including both Exit Sub statements and the exception
                ' path.
                Me.UpdateStatus()
            End Try
        End If
    End Sub

    Private Sub btnApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnApply.Click
        Dim patch As Patch.IPatch = GetSelectedPatch()
        ' Applies is read here and again in ApplyPatch, so the wrong-file message appears only if
        ' the value changes between these two reads.
        If patch IsNot Nothing AndAlso patch.Applies Then
            ApplyPatch(patch, True)
        End If
    End Sub
    Private Sub btnRestore_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRestore.Click
        Dim patch As Patch.IPatch = GetSelectedPatch()
        If patch IsNot Nothing AndAlso patch.Applies Then
            ApplyPatch(patch, False)
        End If
    End Sub

    Private Sub lnkAbout_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkAbout.LinkClicked
        ' Shows the default instance of the about form modally, blocking this form until it
        ' closes.
        My.Forms.frmAbout.ShowDialog()
    End Sub
End Class

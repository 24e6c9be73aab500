''' <summary>
''' The check bytes border the patched range on both sides: &amp;HAA51C + 3 = &amp;HAA51F, and
''' &amp;HAA51F + 4 = &amp;HAA523.
''' </summary>
Friend Class RedAlert2v1006
  Inherits Patch.PatchBase

  Private m_Filename As String

  Public Sub New()
    MyClass.New("game.exe")
  End Sub
  Public Sub New(filename As String)
    MyBase.New()

    m_Filename = filename
  End Sub

  Protected Overrides Function GetFileName() As String
    Return m_Filename
  End Function
  ''' <summary>
  ''' -1 skips the file size check in Applies.
  ''' </summary>
  Protected Overrides Function GetFileSize() As Long
    Return -1
  End Function
  Protected Overrides Function GetCheckItems() As IEnumerable(Of Patch.PatchBase.DataItem)
    Return New Patch.PatchBase.DataItem() {
      New Patch.PatchBase.DataItem(&HAA51C,
        New Byte() {&H44, &H24, &H1C}),
      New Patch.PatchBase.DataItem(&HAA523,
        New Byte() {&H8B, &H46, &H20})
    }
  End Function
  Protected Overrides Function GetPatchItems() As IEnumerable(Of Patch.PatchBase.PatchItem)
    Return New Patch.PatchBase.PatchItem() {
      New Patch.PatchBase.PatchItem(&HAA51F,
        New Byte() {&H3C, &H1, &H75, &HC},
        New Byte() {&H90, &H90, &H90, &H90})
    }
  End Function
End Class

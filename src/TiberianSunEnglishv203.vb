''' <summary>
''' The check bytes border the patched range on both sides: &amp;H8AC2B + 4 = &amp;H8AC2F, and
''' &amp;H8AC2F + 4 = &amp;H8AC33.
''' </summary>
Friend Class TiberianSunEnglishv203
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
      New Patch.PatchBase.DataItem(&H8AC2B,
        New Byte() {&H8A, &H44, &H24, &H1C}),
      New Patch.PatchBase.DataItem(&H8AC33,
        New Byte() {&H8B, &H46, &H20})
    }
  End Function
  Protected Overrides Function GetPatchItems() As IEnumerable(Of Patch.PatchBase.PatchItem)
    Return New Patch.PatchBase.PatchItem() {
      New Patch.PatchBase.PatchItem(&H8AC2F,
        New Byte() {&H3C, &H1, &H75, &HC},
        New Byte() {&H90, &H90, &H90, &H90})
    }
  End Function
End Class

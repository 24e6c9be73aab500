''' <summary>
''' The check bytes border the patched range on both sides: &amp;HBA61B + 4 = &amp;HBA61F, and
''' &amp;HBA61F + 4 = &amp;HBA623.
''' </summary>
Friend Class YurisRevengev1001
  Inherits Patch.PatchBase

  Private m_Filename As String

  Public Sub New()
    MyClass.New("gamemd.exe")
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
      New Patch.PatchBase.DataItem(&HBA61B,
        New Byte() {&H8A, &H44, &H24, &H1C}),
      New Patch.PatchBase.DataItem(&HBA623,
        New Byte() {&H8B, &H56, &H20})
    }
  End Function
  Protected Overrides Function GetPatchItems() As IEnumerable(Of Patch.PatchBase.PatchItem)
    Return New Patch.PatchBase.PatchItem() {
      New Patch.PatchBase.PatchItem(&HBA61F,
        New Byte() {&H3C, &H1, &H75, &HA},
        New Byte() {&H90, &H90, &H90, &H90})
    }
  End Function
End Class

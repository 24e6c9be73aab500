Imports System.IO

Namespace Patch
''' <summary>
''' Subclasses supply the file name, expected size, check bytes and patch bytes. Each is fetched
''' once and cached, so later changes in a subclass are not seen.
''' </summary>
Friend MustInherit Class PatchBase
  Implements IPatch

  Private m_Filename As String
  Private m_FileSize As Long?

  Private m_CheckItems As List(Of DataItem)
  Private m_PatchItems As List(Of PatchItem)

  Public Class DataItem
    ''' <summary>
    ''' The bytes are copied, so later changes to the caller's sequence do not affect this item.
    ''' </summary>
    Public Sub New(offset As Long, data As IEnumerable(Of Byte))
      If offset < 0 Then
        Throw New ArgumentOutOfRangeException("offset", "Offset cannot be negative.")
      End If

      If data Is Nothing Then
        Throw New ArgumentNullException("data")
      End If
      If Not data.Any Then
        Throw New ArgumentException("Data contains no elements.")
      End If

      m_Offset = offset
      m_Data = data.ToArray()
    End Sub

    Private m_Offset As Long
    Private m_Data() As Byte

    Public ReadOnly Property Offset() As Long
      Get
        Return m_Offset
      End Get
    End Property
    Public ReadOnly Property Data() As ICollection(Of Byte)
      Get
        Return Array.AsReadOnly(m_Data)
      End Get
    End Property
  End Class

  Public Class PatchItem
    Inherits DataItem

    ''' <summary>
    ''' Original and patched bytes must be the same length, so Restore writes back exactly the range
    ''' that Patch overwrote.
    ''' </summary>
    Public Sub New(offset As Long, original() As Byte, patched As IEnumerable(Of Byte))
      MyBase.New(offset, original)

      If patched Is Nothing Then
        Throw New ArgumentNullException("patched")
      End If
      If Not patched.Any Then
        Throw New ArgumentException("Patched contains no elements.")
      End If
      If original.Length <> patched.Count Then
        Throw New ArgumentException("Original and Patched bytes length do not match.")
      End If

      m_Patched = patched.ToArray()
    End Sub

    Private m_Patched() As Byte

    Public ReadOnly Property Patched() As ICollection(Of Byte)
      Get
        Return Array.AsReadOnly(m_Patched)
      End Get
    End Property
  End Class

  Public ReadOnly Property Applies() As Boolean Implements IPatch.Applies
    Get
      Dim s As String = Me.GetFileNameInternal()
      If Not String.IsNullOrEmpty(s) Then
        Try
          Dim fi As New FileInfo(s)
          If fi.Exists Then
            Dim fs As Long = Me.GetFileSizeInternal()
            ' A size below zero turns the size check off. Every shipped subclass returns -1.
            If fs >= 0 AndAlso fi.Length <> fs Then
              Return False
            End If

            ' Each patch item must end before the last byte of the file. For example, offset
            ' &HAA51F with 4 bytes needs a file longer than &HAA523 bytes.
            Dim outside_items As IEnumerable(Of PatchItem) = Me.GetPatchItemsInternal().
              Where(Function(item As PatchItem) _
                      Not (item.Offset >= 0 AndAlso _
                      item.Offset + item.Data.Count < fi.Length))
            If outside_items.Any Then
              Return False
            End If

            ' The check bytes confirm the version. They are not changed by Patch or Restore, so
            ' they match in either state.
            Dim check_items As IEnumerable(Of DataItem) = Me.GetCheckItemsInternal().
              Select(Function(item As DataItem) _
                       New DataItem(item.Offset, item.Data))
            Return Me.ProcessData(False, check_items, AddressOf Me.CompareData)
          End If
        Catch
        End Try
      End If

      Return False
    End Get
  End Property
  ''' <summary>
  ''' IsPatched and IsOriginal can both be False when the bytes match neither set.
  ''' </summary>
  Public ReadOnly Property IsPatched() As Boolean Implements IPatch.IsPatched
    Get
      Dim patch_items As IEnumerable(Of DataItem) = Me.GetPatchItemsInternal().
        Select(Function(item As PatchItem) _
                 New DataItem(item.Offset, item.Patched))
      Return Me.ProcessData(False, patch_items, AddressOf Me.CompareData)
    End Get
  End Property
  Public ReadOnly Property IsOriginal() As Boolean Implements IPatch.IsOriginal
    Get
      Dim original_items As IEnumerable(Of DataItem) = Me.GetPatchItemsInternal().
        Select(Function(item As PatchItem) _
                 New DataItem(item.Offset, item.Data))
      Return Me.ProcessData(False, original_items, AddressOf Me.CompareData)
    End Get
  End Property
  Public Function Patch() As Boolean Implements IPatch.Patch
    Dim patch_items As IEnumerable(Of DataItem) = Me.GetPatchItemsInternal().
      Select(Function(item As PatchItem) _
               New DataItem(item.Offset, item.Patched))
    Return Me.ProcessData(True, patch_items, AddressOf Me.WriteData)
  End Function
  Public Function Restore() As Boolean Implements IPatch.Restore
    Dim original_items As IEnumerable(Of DataItem) = Me.GetPatchItemsInternal().
      Select(Function(item As PatchItem) _
               New DataItem(item.Offset, item.Data))
    Return Me.ProcessData(True, original_items, AddressOf Me.WriteData)
  End Function

  <DebuggerStepThrough()>
  Protected Overridable Function GetPatchItems() As IEnumerable(Of PatchItem)
    Return Nothing
  End Function
  <DebuggerStepThrough()>
  Protected Overridable Function GetCheckItems() As IEnumerable(Of DataItem)
    Return Nothing
  End Function
  <DebuggerStepThrough()>
  Protected Overridable Function GetFileSize() As Long
    Return -1
  End Function
  <DebuggerStepThrough()>
  Protected Overridable Function GetFileName() As String
    Return Nothing
  End Function

  <DebuggerStepThrough()>
  Private Function GetFileNameInternal() As String
    ' A null or empty name is stored as String.Empty, so GetFileName is called only once.
    If m_Filename Is Nothing Then
      m_Filename = Me.GetFileName()
      If String.IsNullOrEmpty(m_Filename) Then
        m_Filename = String.Empty
      End If
    End If

    Return m_Filename
  End Function

  <DebuggerStepThrough()>
  Private Function GetFileSizeInternal() As Long
    If Not m_FileSize.HasValue Then
      m_FileSize = Me.GetFileSize()
    End If

    Return m_FileSize.Value
  End Function
  <DebuggerStepThrough()>
  Private Function GetCheckItemsInternal() As List(Of DataItem)
    If m_CheckItems Is Nothing Then
      m_CheckItems = New List(Of DataItem)

      Dim check_items As IEnumerable(Of DataItem) = Me.GetCheckItems()
      If check_items IsNot Nothing Then
        m_CheckItems.AddRange(check_items)
      End If
    End If

    Return m_CheckItems
  End Function
  <DebuggerStepThrough()>
  Private Function GetPatchItemsInternal() As List(Of PatchItem)
    If m_PatchItems Is Nothing Then
      m_PatchItems = New List(Of PatchItem)

      Dim patch_items As IEnumerable(Of PatchItem) = Me.GetPatchItems()
      If patch_items IsNot Nothing Then
        m_PatchItems.AddRange(patch_items)
      End If
    End If

    Return m_PatchItems
  End Function

  ''' <summary>
  ''' This stops at the first item for which func returns False. An empty item list returns True
  ''' without opening the file.
  ''' </summary>
  Private Function ProcessData(Writable As Boolean, items As IEnumerable(Of DataItem), func As Func(Of Stream, DataItem, Boolean)) As Boolean
    If items Is Nothing Or func Is Nothing Then
      Return False
    End If

    If items.Any Then
      Dim s As String = Me.GetFileNameInternal()
      If s IsNot Nothing Then
        Dim fa As FileAccess = If(Writable, FileAccess.ReadWrite, FileAccess.Read)

        Using fs As New FileStream(s, FileMode.Open, fa)
          For Each item As DataItem In items
            If Not func.Invoke(fs, item) Then
              Return False
            End If
          Next
        End Using
      End If
    End If

    Return True
  End Function
  Private Function CompareData(stream As Stream, item As DataItem) As Boolean
    If stream IsNot Nothing Then
      stream.Seek(item.Offset, SeekOrigin.Begin)
      For Each b As Byte In item.Data
        ' Past the end, ReadByte returns -1, which never equals a byte, so the comparison fails.
        If b <> stream.ReadByte() Then
          Return False
        End If
      Next
      Return True
    End If

    Return False
  End Function
  ''' <summary>
  ''' An exception returns False. Items already written by the same ProcessData call stay written.
  ''' </summary>
  Private Function WriteData(stream As Stream, item As DataItem) As Boolean
    If stream IsNot Nothing Then
      Try
        Dim ba As Byte() = item.Data.ToArray()

        stream.Seek(item.Offset, SeekOrigin.Begin)
        stream.Write(ba, 0, ba.Count)
        Return True
      Catch
      End Try
    End If

    Return False
  End Function
End Class
End Namespace

Imports CnCGraphicsPatch.Patch

''' <summary>
''' Each test gets its own temporary folder, deleted afterwards.
''' </summary>
Public MustInherit Class GameFolderTest
    Implements IDisposable

    ''' <summary>
    ''' A random name under the temp path; xUnit creates a new instance per test, so each test gets
    ''' a fresh folder.
    ''' </summary>
    Protected ReadOnly Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        ' Recursive, so the game files the test wrote go with the folder.
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' Writes a file of zeros long enough for every shipped patch, holding the given spans
    ''' ("offset:bytes", both in hex).
    ''' </summary>
    Protected Shared Function WriteGame(file As String, spans As String) As String
        ' Covers indexes 0 to &HBA6FF; the highest span used, 4 bytes at BA623, ends at BA626.
        Dim data(&HBA700 - 1) As Byte
        ' Spans are separated by single spaces, and each needs an "offset:bytes" pair or parts(1)
        ' does not exist.
        For Each span As String In spans.Split(" "c)
            Dim parts() As String = span.Split(":"c)
            ' A later span overwrites an earlier one where they overlap. CopyTo throws if a span
            ' runs past the end of data.
            Bytes(parts(1)).CopyTo(data, Convert.ToInt32(parts(0), 16))
        Next
        System.IO.File.WriteAllBytes(file, data)
        Return file
    End Function

    Protected Shared Function Bytes(hex As String) As Byte()
        ' Two hex digits per byte, so "8B4620" gives {&H8B, &H46, &H20}; an odd last digit is
        ' dropped by the integer division.
        Return Enumerable.Range(0, hex.Length \ 2).Select(Function(i) Convert.ToByte(hex.Substring(i * 2, 2), 16)).ToArray()
    End Function
End Class

Public Class PatchTests
    Inherits GameFolderTest

    Private Shared Function ReadAt(file As String, offset As Integer, count As Integer) As Byte()
        ' Returns fewer than count bytes if the file ends first.
        Return System.IO.File.ReadAllBytes(file).Skip(offset).Take(count).ToArray()
    End Function

    Private Function TempFile() As String
        ' Only a name inside Folder; nothing is created until a test writes it.
        Return Path.Combine(Folder, Path.GetRandomFileName())
    End Function

    ''' <summary>
    ''' Each row gives the patch type, its check spans, the offset of the four patched bytes and the
    ''' original bytes found there.
    ''' </summary>
    <Theory>
    <InlineData(GetType(RedAlert2v1006), "AA51C:44241C AA523:8B4620", &HAA51F, "3C01750C")>
    <InlineData(GetType(TiberianSunEnglishv203), "8AC2B:8A44241C 8AC33:8B4620", &H8AC2F, "3C01750C")>
    <InlineData(GetType(YurisRevengev1001), "BA61B:8A44241C BA623:8B5620", &HBA61F, "3C01750A")>
    Public Sub PatchAndRestoreWriteTheirBytes(patchType As Type, checks As String, offset As Integer, original As String)
        ' Hex gives uppercase digits with no prefix, so &HAA51F becomes "AA51F", the form
        ' WriteGame parses.
        Dim file As String = WriteGame(TempFile(), checks & " " & Hex(offset) & ":" & original)
        ' Each patch type is built through its constructor that takes the file name.
        Dim patch As IPatch = DirectCast(Activator.CreateInstance(patchType, file), IPatch)
        Assert.True(patch.Applies)
        Assert.True(patch.IsOriginal)

        Assert.True(patch.Patch())
        Assert.Equal(Bytes("90909090"), ReadAt(file, offset, 4))
        Assert.True(patch.IsPatched)
        Assert.False(patch.IsOriginal)

        Assert.True(patch.Restore())
        Assert.Equal(Bytes(original), ReadAt(file, offset, 4))
        Assert.True(patch.IsOriginal)
        Assert.False(patch.IsPatched)
    End Sub

    <Fact>
    Public Sub AppliesOnlyToAMatchingFile()
        ' The file was never written.
        Assert.False(New RedAlert2v1006(TempFile()).Applies)

        ' It differs from the matching checks only at AA524, where the byte is &H56 instead of
        ' &H46.
        Dim wrongCheck As String = WriteGame(TempFile(), "AA51C:44241C AA523:8B5620 AA51F:3C01750C")
        Assert.False(New RedAlert2v1006(wrongCheck).Applies)

        ' Offset 4 with 2 bytes must end before the last byte of the file.
        Dim tooShort As String = TempFile()
        ' New Byte(5) has 6 bytes, indexes 0 to 5, so the item's bytes 4 and 5 reach the last byte
        ' and are refused; the 7-byte file passes.
        System.IO.File.WriteAllBytes(tooShort, New Byte(5) {})
        Assert.False(New OneItemPatch(tooShort).Applies)
        System.IO.File.WriteAllBytes(tooShort, New Byte(6) {})
        Assert.True(New OneItemPatch(tooShort).Applies)
    End Sub

    <Fact>
    Public Sub OtherBytesAreNeitherPatchedNorOriginal()
        ' Only the first two bytes at AA51F match the original, and the last two are &H90.
        Dim file As String = WriteGame(TempFile(), "AA51C:44241C AA523:8B4620 AA51F:3C019090")
        Dim patch As New RedAlert2v1006(file)
        Assert.True(patch.Applies)
        Assert.False(patch.IsPatched)
        Assert.False(patch.IsOriginal)
    End Sub

    <Fact>
    Public Sub ItemsRefuseBadArguments()
        ' A negative offset is out of range, and empty data is refused.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() New PatchBase.DataItem(-1, {CByte(1)}))
        Assert.Throws(Of ArgumentException)(Function() New PatchBase.DataItem(0, New Byte() {}))
        ' The second and third byte arrays must have the same length: 1 against 0 and 1 against 2
        ' are both refused.
        Assert.Throws(Of ArgumentException)(Function() New PatchBase.PatchItem(0, {CByte(1)}, New Byte() {}))
        Assert.Throws(Of ArgumentException)(Function() New PatchBase.PatchItem(0, {CByte(1)}, {CByte(2), CByte(3)}))
    End Sub

    ''' <summary>
    ''' No check bytes, so only the length rule of Applies decides.
    ''' </summary>
    Private Class OneItemPatch
        Inherits PatchBase

        Private ReadOnly m_Filename As String

        Public Sub New(filename As String)
            m_Filename = filename
        End Sub
        Protected Overrides Function GetFileName() As String
            Return m_Filename
        End Function
        Protected Overrides Function GetPatchItems() As IEnumerable(Of PatchItem)
            ' A single item of two bytes at offset 4, so the file length alone decides Applies.
            Return {New PatchItem(4, {CByte(1), CByte(2)}, {CByte(3), CByte(4)})}
        End Function
    End Class
End Class

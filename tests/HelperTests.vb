''' <summary>Rules of the helper modules: byte positions and widths, numeric text and registry copies.</summary>
Public Class HelperTests

    <Fact>
    Public Sub IsChrTellsWhatStandsAtTheBytePosition()
        ' The culture is saved so that the Finally can restore it, because a ja-JP culture left in
        ' place would change Asc for later code on this thread.
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' Asc gives Shift-JIS codes, as on Japanese Windows, only under a Japanese culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ja-JP")
        Try
            ' Positions count from 1 over the Shift-JIS bytes: "a" at 1 gives 0, byte 2 of "漢漢" is
            ' the trail byte of the first kanji and gives 1, and byte 1 of "漢a" is a lead byte and
            ' gives -1.
            Assert.Equal(0S, NseLibv9.IsChr("a漢", 1))
            Assert.Equal(1S, NseLibv9.IsChr("漢漢", 2))
            Assert.Equal(-1S, NseLibv9.IsChr("漢a", 1))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub IsWideCharFlagsWideHalfAndMixedText()
        Dim flag As Short
        ' The flag gives the kind of text, 2 for all wide, 1 for all half-width and 3 for mixed;
        ' only all-wide text returns True.
        Assert.True(modCalveTiaV10.IsWideChar("漢字", flag))
        Assert.Equal(2S, flag)
        Assert.False(modCalveTiaV10.IsWideChar("AB", flag))
        Assert.Equal(1S, flag)
        Assert.False(modCalveTiaV10.IsWideChar("A漢", flag))
        Assert.Equal(3S, flag)
    End Sub

    <Fact>
    Public Sub ToLngTruncatesAtTheDot()
        ' The fraction is cut off toward zero, so "-3.7" gives -3 rather than -4, and "-.5" gives
        ' 0.
        Assert.Equal(-3L, NseLibv9.ToLng("-3.7"))
        Assert.Equal(0L, NseLibv9.ToLng("-.5"))
    End Sub

    <Fact>
    Public Sub CopyRegistKeepsTheKindsOfValues()
        ' A new random key under the current user keeps runs apart, and the Finally removes the
        ' whole tree even when an assertion fails.
        Dim rootName = "Software\swimdb-" & Guid.NewGuid().ToString("N")
        Dim root = Registry.CurrentUser.CreateSubKey(rootName)
        Try
            Dim org = root.CreateSubKey("org")
            org.SetValue("path", "%HOME%\x", RegistryValueKind.ExpandString)
            org.CreateSubKey("sub").SetValue("count", 5L, RegistryValueKind.QWord)
            ' Both CopyRegist versions run on the same org key, each into its own new key, with
            ' the destination passed first.
            For Each copy In New Func(Of RegistryKey, RegistryKey, Boolean)() {AddressOf NseLibv9.CopyRegist, AddressOf modCalveTiaV10.CopyRegist}
                Dim des = root.CreateSubKey("des" & Guid.NewGuid().ToString("N"))
                Assert.True(copy(des, org))
                Assert.Equal(RegistryValueKind.ExpandString, des.GetValueKind("path"))
                ' DoNotExpandEnvironmentNames reads the stored text, so the check fails if %HOME%
                ' was copied already expanded.
                Assert.Equal("%HOME%\x", des.GetValue("path", Nothing, RegistryValueOptions.DoNotExpandEnvironmentNames))
                ' The QWord value inside a subkey shows that the copy descends into subkeys and
                ' keeps 64-bit kinds.
                Assert.Equal(RegistryValueKind.QWord, des.OpenSubKey("sub").GetValueKind("count"))
                Assert.Equal(5L, des.OpenSubKey("sub").GetValue("count"))
            Next
        Finally
            Registry.CurrentUser.DeleteSubKeyTree(rootName)
        End Try
    End Sub

End Class

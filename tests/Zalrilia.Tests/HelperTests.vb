Imports System.Globalization
Imports System.Threading

Public Class HelperTests

    <Fact>
    Public Sub ComparesBytesAndGeneratesRandomStrings()
        ' Bytes compares lengths as well as contents, so {1,2} against {1,2,3} is False even
        ' though the common prefix matches.
        Assert.True(ArrayCompare.Bytes({1, 2}, {1, 2}))
        Assert.False(ArrayCompare.Bytes({1, 2}, {1, 3}))
        Assert.False(ArrayCompare.Bytes({1, 2}, {1, 2, 3}))

        ' Generated strings contain only upper-case letters and digits and have exactly the
        ' requested length. A length of 0 gives an empty string.
        Assert.Matches("^[A-Z0-9]{20}$", RandomString.Generate(20))
        Assert.Equal("", RandomString.Generate(0))
    End Sub

    <Fact>
    Public Sub TryLockSkipsLockHeldByAnotherThread()
        ' The free object is never locked elsewhere. The held object is locked by the holder
        ' thread for the whole TryLock call.
        Dim free As New Object(), held As New Object()
        Dim taken As New ManualResetEventSlim(), release As New ManualResetEventSlim()
        ' The holder thread takes the lock on held, signals taken, and keeps the lock until
        ' release is set. TryLock therefore meets a lock owned by another thread.
        Dim holder As New Thread(Sub()
                                     SyncLock held
                                         taken.Set()
                                         release.Wait()
                                     End SyncLock
                                 End Sub)
        holder.Start()
        ' Waiting here guarantees that the holder already owns held. Otherwise the test thread
        ' could enter held first and the check would prove nothing.
        taken.Wait()
        Try
            ' TryLock is given 50 as its wait argument and returns only the objects it managed to
            ' enter. Here that is free alone, because held stays owned by the other thread.
            Dim locked As List(Of Object) = Locker.TryLock({free, held}, 50)
            Assert.Equal({free}, locked)
            Locker.ReleaseLock(locked)
            ' Monitor.IsEntered checks the calling thread, so False shows that ReleaseLock exited
            ' the lock TryLock took on free.
            Assert.False(Monitor.IsEntered(free))
        Finally
            ' Release must be set before Join. Otherwise the holder never leaves SyncLock and Join
            ' waits forever.
            release.Set()
            holder.Join()
        End Try
    End Sub

    <Fact>
    Public Sub DataLimitsWidenNarrowRangesAndMakeThemSymmetric()
        ' Equal bounds are widened by 10% of their magnitude: 100 becomes 90..110 and -100 becomes
        ' -110..-90. Bounds that already differ, such as 1 and 5, are returned unchanged.
        Dim widened As Mathematics.Range = DataLimits.IncreaseDifference(100, 100)
        Assert.Equal({90.0F, 110.0F}, {widened.Low, widened.High})
        widened = DataLimits.IncreaseDifference(-100, -100)
        Assert.Equal({-110.0F, -90.0F}, {widened.Low, widened.High})
        widened = DataLimits.IncreaseDifference(1, 5)
        Assert.Equal({1.0F, 5.0F}, {widened.Low, widened.High})

        Dim limits As New DataLimits With {.Real = New Mathematics.Range(-3, 1), .Imaginary = New Mathematics.Range(2, 2), .Phase = New Mathematics.Range(-10, 20)}
        ' With True, each range is mirrored about zero using its larger magnitude. Real -3..1
        ' becomes -3..3 and Phase -10..20 becomes -20..20. Imaginary 2..2 ends at -2.2..2.2, which
        ' matches widening to 1.8..2.2 first and then mirroring 2.2.
        limits.IncreaseDifferences(True)
        Assert.Equal({-3.0F, 3.0F}, {limits.Real.Low, limits.Real.High})
        Assert.Equal({-2.2F, 2.2F}, {limits.Imaginary.Low, limits.Imaginary.High})
        Assert.Equal({-20.0F, 20.0F}, {limits.Phase.Low, limits.Phase.High})
    End Sub

    <Fact>
    Public Sub RegExHelpers()
        Assert.True(RegEx.IsValidIP("192.168.1.10"))
        ' An octet above 255 and an empty string are both rejected.
        Assert.False(RegEx.IsValidIP("256.1.1.1"))
        Assert.False(RegEx.IsValidIP(""))
        Assert.Equal("ab", RegEx.GetAlpha("a1-b2"))
        Assert.Equal("a1b2", RegEx.GetAlphaNumeric("a1-b2"))
        ' Letters, digits, underscores and hyphens survive; the space and "!" are dropped.
        Assert.Equal("a_1-b2", RegEx.GetAlphaNumericAndLines("a_1-b 2!"))
        Assert.Equal("b.txt", RegEx.GetBasename("C:\a\b.txt"))
        ' A trailing newline counts as starting another line, so text with two newlines has 3
        ' lines.
        Assert.Equal(3, RegEx.GetLineCount("a" & Environment.NewLine & "b" & Environment.NewLine))
        ' GetNumericInteger joins every digit in the text ("a1b23" gives 123). GetNumerics instead
        ' returns each run of digits as its own number, giving 12 and 3.
        Assert.Equal(123, RegEx.GetNumericInteger("a1b23"))
        Assert.Equal({12, 3}, RegEx.GetNumerics("a12b3"))
        Assert.Equal("abc", RegEx.StripSlashes("a\b/c"))
        Assert.Equal("cba", RegEx.ReverseString("abc"))
        Assert.True(RegEx.FilePathIsOK("dir/file.txt"))
        ' A NUL character makes a path invalid. FileNameIsOK rejects a name that contains a slash,
        ' even though FilePathIsOK accepts that same path.
        Assert.False(RegEx.FilePathIsOK("file" & Chr(0)))
        Assert.True(RegEx.FileNameIsOK("file.txt"))
        Assert.False(RegEx.FileNameIsOK("dir/file.txt"))

        ' The test switches to the invariant culture so that "2.5" reads with a dot as the decimal
        ' separator whatever the machine's culture. The saved culture is restored in Finally.
        Dim saved As CultureInfo = Thread.CurrentThread.CurrentCulture
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
        Try
            Assert.Equal(2.5F, RegEx.GetNumericSingle("x2.5 V"))
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

End Class

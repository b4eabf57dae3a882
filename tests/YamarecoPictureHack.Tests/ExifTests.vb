''' <summary>
''' Checks that Exif.CreateExif fetches a photo from the local test site and fills its properties
''' from the photo's tags. The properties hold raw numbers, texts for coded tags and the original
''' date. The tests also cover a photo without a date or with unlisted codes, a photo that is not
''' there, and parsing under a culture with another calendar.
''' </summary>
Public Class ExifTests
    <Fact>
    Public Sub CreateExifReadsThePhotosTags()
        Dim exif As New Exif()
        Assert.True(exif.CreateExif(Site & "photo/1001/101.jpg"))
        Assert.Equal("Canon", exif.Make)
        Assert.Equal("Canon EOS Kiss X7", exif.Model)
        ' 0.004 seconds equals 1/250, so the same exposure is expected both as a number and as a
        ' fraction.
        Assert.Equal(0.004D, exif.ExposureTime)
        Assert.Equal("1/250", exif.ExposureTimeString)
        Assert.Equal(8D, exif.FNumber)
        Assert.Equal(200US, exif.ISOSpeedRatings)
        Assert.Equal(New Date(2024, 5, 3, 9, 15, 30), exif.DateTimeOriginal)
        Assert.Equal(24UI, exif.FocalLength)
        Assert.Equal(38US, exif.FocalLengthIn35mmFilm)
        Assert.Equal("Off, Did not fire", exif.Flash)
        Assert.Equal("Horizontal(normal)", exif.Orientation)
        Assert.Equal("Auto", exif.ExposureMode)
        Assert.Equal("Aperture-priority AE", exif.ExposureProgram)
        Assert.Equal("Multi-segment", exif.MeteringMode)
        Assert.Equal(160UI, exif.ImageWidth)
    End Sub

    <Fact>
    Public Sub CreateExifWithoutDateOrUnlistedCodesOrPhoto()
        Dim exif As New Exif()
        ' Taken before the call, so the range check below accepts a date that CreateExif set to
        ' the current time for a photo without one.
        Dim called = Now
        exif.CreateExif(Site & "photo/1002/201.jpg")
        Assert.InRange(exif.DateTimeOriginal, called, Now)
        Assert.Equal("", exif.ExposureMode)
        ' The response that the thrown WebException carries is closed so that its connection is
        ' not left open.
        Assert.ThrowsAny(Of Net.WebException)(Function() exif.CreateExif(Site & "photo/1001/none.jpg")).Response.Close()
    End Sub

    <Fact>
    Public Sub CreateExifReadsALongExposureAndTheDateUnderAnotherCalendar()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' th-TH uses the Thai Buddhist calendar by default, where 2024 is 2567, so a culture-bound
        ' parse would give the wrong year.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("th-TH")
        Try
            Dim exif As New Exif()
            exif.CreateExif(Site & "photo/1002/202.jpg")
            ' A two-second exposure is expected as "2", not as a fraction.
            Assert.Equal("2", exif.ExposureTimeString)
            Assert.Equal(New Date(2024, 6, 1, 14, 20, 0), exif.DateTimeOriginal)
        Finally
            ' Restored in Finally so the changed culture does not carry over to later tests on
            ' this thread.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub
End Class

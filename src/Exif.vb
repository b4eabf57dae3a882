' Downloads a photo from a URL, reads its Exif tags through System.Drawing and keeps chosen values
' in fields that the read-only properties return. CreateExif fills every field in one pass, so
' until it runs numbers are zero and strings empty. Coded tags become text through the private Set
' functions, and text tags pass through toStrings. Rational tags hold a 32-bit numerator followed
' by a 32-bit denominator, which are divided here.
Imports System.Net

Public Class Exif

    ''' <summary>
    ''' Set from the decoded bitmap's Width, not from an Exif tag, so every image that loads gets a
    ''' value.
    ''' </summary>
    Private _ImageWidth As UInt32
    ''' <summary>
    ''' Holds the bitmap's Height, set in the same way as the width.
    ''' </summary>
    Private _ImageLength As UInt32
    Private _BitsPerSample As UInt16

    Private _Make As [String] = ""
    Private _Model As [String] = ""
    Private _Orientation As [String] = ""
    ''' <summary>
    ''' The rational is divided as a Double and then stored as a whole number. For example 72/1
    ''' gives 72 and 300/2 gives 150.
    ''' </summary>
    Private _XResolution As UInt32
    Private _YResolution As UInt32
    Private _ResolutionUnit As String = ""
    Private _CreatorTool As String = ""

    ''' <summary>
    ''' Holds the ratio as a Decimal, so 1/250 is kept as 0.004.
    ''' </summary>
    Private _ExposureTime As Decimal
    Private _FNumber As Decimal
    Private _ExposureProgram As String = ""
    Private _ISOSpeedRatings As UInt16

    ''' <summary>
    ''' CreateExif first sets this to the time of the call, so it stays at that time when tag 0x9003
    ''' is absent.
    ''' </summary>
    Private _DateTimeOriginal As Date
    Private _ExposureBiasValue As Decimal
    Private _MeteringMode As String = ""

    Private _Flash As String = ""

    ''' <summary>
    ''' Whole number only. A ratio of 185/10 gives 18.5, which VB's conversion rounds to the even
    ''' value 18.
    ''' </summary>
    Private _FocalLength As UInt32
    Private _ColorSpace As String = ""
    Private _SensingMethod As String = ""
    Private _ExposureMode As String = ""
    Private _WhiteBalance As String = ""
    Private _FocalLengthIn35mmFilm As UInt16

    Public ReadOnly Property ImageWidth() As UInt32
        Get
            Return _ImageWidth
        End Get
    End Property

    Public ReadOnly Property ImageLength() As UInt32
        Get
            Return _ImageLength
        End Get
    End Property

    Public ReadOnly Property BitsPerSample() As UInt16
        Get
            Return _BitsPerSample
        End Get
    End Property

    Public ReadOnly Property Make() As [String]
        Get
            Return _Make
        End Get
    End Property

    Public ReadOnly Property Model() As [String]
        Get
            Return _Model
        End Get
    End Property

    Public ReadOnly Property Orientation() As [String]
        Get
            Return _Orientation
        End Get
    End Property

    Public ReadOnly Property XResolution() As UInt32
        Get
            Return _XResolution
        End Get
    End Property

    Public ReadOnly Property YResolution() As UInt32
        Get
            Return _YResolution
        End Get
    End Property

    Public ReadOnly Property ResolutionUnit() As String
        Get
            Return _ResolutionUnit
        End Get
    End Property

    Public ReadOnly Property CreatorTool() As String
        Get
            Return _CreatorTool
        End Get
    End Property

    Public ReadOnly Property ExposureTime() As Decimal
        Get
            Return _ExposureTime
        End Get
    End Property

    Public ReadOnly Property ExposureTimeString() As String
        Get
            ' Shows the shutter speed as a fraction. For example, 0.004 s gives 1/250, and one
            ' second or more shows the seconds, such as 2. This needs a non-zero _ExposureTime,
            ' which only happens when tag 0x829A was read.
            If _ExposureTime >= 1 Then Return _ExposureTime.ToString()
            ' Decimal division and Math.Round give the denominator. For example 1/30 is stored as
            ' about 0.0333333333333333, so 1 / that is about 30.0000000003, which rounds to 30.
            Return [String].Format("1/{0}", Math.Round(1 / _ExposureTime))
        End Get
    End Property

    Public ReadOnly Property FNumber() As Decimal
        Get
            Return _FNumber
        End Get
    End Property

    Public ReadOnly Property ExposureProgram() As String
        Get
            Return _ExposureProgram
        End Get
    End Property

    Public ReadOnly Property ISOSpeedRatings() As UInt16
        Get
            Return _ISOSpeedRatings
        End Get
    End Property

    Public ReadOnly Property DateTimeOriginal() As Date
        Get
            Return _DateTimeOriginal
        End Get
    End Property

    Public ReadOnly Property ExposureBiasValue() As Decimal
        Get
            Return _ExposureBiasValue
        End Get
    End Property

    Public ReadOnly Property MeteringMode() As [String]
        Get
            Return _MeteringMode
        End Get
    End Property

    Public ReadOnly Property Flash() As [String]
        Get
            Return _Flash
        End Get
    End Property

    Public ReadOnly Property FocalLength() As UInt32
        Get
            Return _FocalLength
        End Get
    End Property

    Public ReadOnly Property ColorSpace() As [String]
        Get
            Return _ColorSpace
        End Get
    End Property

    Public ReadOnly Property SensingMethod() As String
        Get
            Return _SensingMethod
        End Get
    End Property

    Public ReadOnly Property ExposureMode() As String
        Get
            Return _ExposureMode
        End Get
    End Property

    Public ReadOnly Property WhiteBalance() As String
        Get
            Return _WhiteBalance
        End Get
    End Property

    Public ReadOnly Property FocalLengthIn35mmFilm() As UInt16
        Get
            Return _FocalLengthIn35mmFilm
        End Get
    End Property

    Public Function CreateExif(url As String) As Boolean

        ' Sets a fallback value before any tag is read, because the loop below sets the field only
        ' when tag 0x9003 is present.
        _DateTimeOriginal = Now()

        Dim wc As New WebClient()

        ' The photo goes to a temporary file, as libgdiplus (Mono) gives the Exif tags only of an
        ' image read from a file. All values are copied into fields before the Using block disposes
        ' the image; the file is deleted then.
        Dim file As String = System.IO.Path.GetTempFileName()
        ' DownloadFile writes over the empty temp file. Errors from the download or from decoding
        ' come out as exceptions, so the delete below is skipped.
        wc.DownloadFile(url, file)
        Using img As Image = Image.FromFile(file)

            _ImageWidth = img.Width
            _ImageLength = img.Height

            ' Property items with an Id not listed below are ignored. If an Id appears twice, the
            ' later item overwrites the earlier value.
            For Each i As System.Drawing.Imaging.PropertyItem In img.PropertyItems
                Select Case i.Id
                    ' 0x10F and 0x110 are the Exif camera make and model. Both are ASCII tags and
                    ' lose their trailing NULs in toStrings.
                    Case &H10F
                        _Make = toStrings(i.Value)
                    Case &H110
                        _Model = toStrings(i.Value)
                    Case &H112
                        ' Orientation is an unsigned 16-bit value in the first two bytes. The
                        ' mapped text is stored, not the code.
                        _Orientation = SetOrientation(BitConverter.ToUInt16(i.Value, 0))
                    Case &H11A
                        ' Bytes 0–3 are the numerator and bytes 4–7 the denominator. A zero
                        ' denominator makes the Double infinite or NaN, and converting that to
                        ' UInt32 throws OverflowException.
                        _XResolution = BitConverter.ToUInt32(i.Value, 0) / BitConverter.ToUInt32(i.Value, 4)
                    Case &H11B
                        _YResolution = BitConverter.ToUInt32(i.Value, 0) / BitConverter.ToUInt32(i.Value, 4)
                    Case &H128
                        ' The unit applies to both resolution fields. For example, 2 gives
                        ' "inches", so an X value of 300 means 300 per inch.
                        _ResolutionUnit = SetResolutionUnit(BitConverter.ToUInt16(i.Value, 0))
                    Case &H131
                        _CreatorTool = toStrings(i.Value)

                    Case &H829A
                        ' CDec turns the Double ratio into a Decimal. For example 1/250 becomes
                        ' 0.004, which ExposureTimeString shows as 1/250.
                        _ExposureTime = CDec(BitConverter.ToUInt32(i.Value, 0) / BitConverter.ToUInt32(i.Value, 4))

                    Case &H829D
                        ' The f-number ratio is kept with its fraction, so 28/10 becomes 2.8.
                        _FNumber = CDec(BitConverter.ToUInt32(i.Value, 0) / BitConverter.ToUInt32(i.Value, 4))
                    Case &H8822
                        _ExposureProgram = SetExposureProgram(BitConverter.ToUInt16(i.Value, 0))

                    Case &H8827
                        _ISOSpeedRatings = BitConverter.ToUInt16(i.Value, 0)

                    Case &H9003
                        ' The Exif date text has colons in the date part as well as the time, so a
                        ' fixed pattern with the invariant culture is used. Text in any other form
                        ' throws FormatException. The trailing NUL has to be trimmed in toStrings
                        ' first for the match to succeed.
                        _DateTimeOriginal = DateTime.ParseExact(toStrings(i.Value), "yyyy:MM:dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)

                    Case &H9204
                        ' Exposure bias is a signed rational, so ToInt32 is used for both halves.
                        ' For example −2/3 gives about −0.6667, and 1/3 gives about 0.3333.
                        _ExposureBiasValue = CDec(BitConverter.ToInt32(i.Value, 0) / BitConverter.ToInt32(i.Value, 4))
                    Case &H9207
                        _MeteringMode = SetMeteringMode(BitConverter.ToUInt16(i.Value, 0))
                    Case &H9209
                        ' The raw 16-bit flash code goes to SetFlash, which knows only listed
                        ' combinations of its bits.
                        _Flash = SetFlash(BitConverter.ToUInt16(i.Value, 0))
                    Case &H920A
                        ' The same rounding as for _FocalLength applies. 50/1 stays 50, while
                        ' 185/10 becomes 18.
                        _FocalLength = BitConverter.ToUInt32(i.Value, 0) / BitConverter.ToUInt32(i.Value, 4)
                    Case &HA001
                        _ColorSpace = SetColorSpace(BitConverter.ToUInt16(i.Value, 0))
                    Case &HA217
                        _SensingMethod = SetSensingMethod(BitConverter.ToUInt16(i.Value, 0))
                    Case &HA402
                        _ExposureMode = SetExposureMode(BitConverter.ToUInt16(i.Value, 0))
                    Case &HA403
                        _WhiteBalance = SetWhiteBalance(BitConverter.ToUInt16(i.Value, 0))
                    Case &HA405
                        ' This tag is a plain 16-bit count in millimetres, so it is stored without
                        ' division.
                        _FocalLengthIn35mmFilm = BitConverter.ToUInt16(i.Value, 0)
                End Select
            Next i
        End Using
        ' Runs after the Using block because Image.FromFile keeps the file open until the image is
        ' disposed. Deleting it inside the block would fail.
        System.IO.File.Delete(file)
        Return True
    End Function

    ''' <summary>
    ''' Maps the Exif orientation codes 1 to 8 to text. Like every Set function here, it returns ""
    ''' for any other code, which matches the field's default, so an unknown code looks the same as
    ''' a missing tag.
    ''' </summary>
    Private Function SetOrientation(val As UInt16) As String
        Select Case val
            Case 1
                Return "Horizontal(normal)"
            Case 2
                Return "Mirror horizontal"
            Case 3
                Return "Rotate 180"
            Case 4
                Return "Mirror vertical"
            Case 5
                Return "Mirror horizontal and rotate 270 CW"
            Case 6
                Return "Rotate 90 CW"
            Case 7
                Return "Mirror horizontal and rotate 90 CW"
            Case 8
                Return "Rotate 270 CW"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Code 2 means inches and 3 means centimetres. Code 1 gives "None", which is different from
    ''' the "" returned for unlisted codes.
    ''' </summary>
    Private Function SetResolutionUnit(val As UInt16) As String
        Select Case val '//ResolutionUnit
            Case 1
                Return "None"
            Case 2
                Return "inches"
            Case 3
                Return "cm"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Codes 0 to 9 of the Exif exposure program tag are mapped. Any other code gives "".
    ''' </summary>
    Private Function SetExposureProgram(val As UInt16) As String
        Select Case val
            Case 0
                Return "Not Defined"
            Case 1
                Return "Manual"
            Case 2
                Return "Program AE"
            Case 3
                Return "Aperture-priority AE"
            Case 4
                Return "Shutter speed priority AE"
            Case 5
                Return "Creative(Slow speed)"
            Case 6
                Return "Action(High speed)"
            Case 7
                Return "Portrait"
            Case 8
                Return "Landscape"
            Case 9
                Return "Bulb"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' 255 is matched on its own for "Other", outside the run from 0 to 6.
    ''' </summary>
    Private Function SetMeteringMode(val As UInt16) As String

        Select Case val
            Case 0
                Return "Unknown"
            Case 1
                Return "Average"
            Case 2
                Return "Center-weighted average"
            Case 3
                Return "Spot"
            Case 4
                Return "Multi-spot"
            Case 5
                Return "Multi-segment"
            Case 6
                Return "Partial"
            Case 255
                Return "Other"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' The code is a bit field. Bit 0 means fired, bits 1–2 give the strobe return, bits 3–4 the
    ''' mode, bit 5 no flash function and bit 6 red-eye reduction. For example, 25 is 16 + 8 + 1:
    ''' mode 3 (auto) and fired, so "Auto, Fired". Combinations not listed give "".
    ''' </summary>
    Private Function SetFlash(val As UInt16) As String

        Select Case val
            Case 0
                Return "No Flash"
            Case 1
                Return "Fired"
            Case 5
                Return "Fired, Return not detected"
            Case 7
                Return "Fired, Return detected"
            Case 8
                Return "On, Did not fire"
            Case 9
                Return "On, Fired"
            Case 13
                Return "On, Return not detected"
            Case 15
                Return "On, Return detected"
            Case 16
                Return "Off, Did not fire"
            Case 20
                Return "Off, Did not fire, Return not detected"
            Case 24
                Return "Auto, Did not fire"
            Case 25
                Return "Auto, Fired"
            Case 29
                Return "Auto, Fired, Return not detected"
            Case 31
                Return "Auto, Fired, Return detected"
            Case 32
                Return "No flash function"
            Case 48
                Return "Off, No flash function"
            Case 65
                Return "Fired, Red-eye reduction"
            Case 69
                Return "Fired, Red-eye reduction, Return not detected"
            Case 71
                Return "Fired, Red-eye reduction, Return detected"
            Case 73
                Return "On, Red-eye reduction"
            Case 77
                Return "On, Red-eye reduction, Return not detected"
            Case 79
                Return "On, Red-eye reduction, Return detected"
            Case 80
                Return "Off, Red-eye reduction"
            Case 88
                Return "Auto, Did not fire, Red-eye reduction"
            Case 89
                Return "Auto, Fired, Red-eye reduction"
            Case 93
                Return "Auto, Fired, Red-eye reduction, Return not detected"
            Case 95
                Return "Auto, Fired, Red-eye reduction, Return detected"
            Case Else
                Return ""
        End Select

    End Function

    ''' <summary>
    ''' The codes 65533 to 65535 are 0xFFFD to 0xFFFF. They still fit because the value was read as
    ''' an unsigned 16-bit number.
    ''' </summary>
    Private Function SetColorSpace(val As UInt16) As String

        Select Case val '//ColorSpace
            Case 1
                Return "sRGB"
            Case 2
                Return "Adobe RGB"
            Case 65533
                Return "Wide Gamut RGB"
            Case 65534
                Return "ICC Profile"
            Case 65535
                Return "Uncalibrated"
            Case Else
                Return ""
        End Select

    End Function

    ''' <summary>
    ''' There is no case for 6, so that code falls to Case Else and gives "".
    ''' </summary>
    Private Function SetSensingMethod(val As UInt16) As String
        Select Case val
            Case 1
                Return "Not defined"
            Case 2
                Return "One-chip color area"
            Case 3
                Return "Two-chip color area"
            Case 4
                Return "Three-chip color area"
            Case 5
                Return "Color sequential area"
            Case 7
                Return "Trilinear"
            Case 8
                Return "Color sequential linear"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Only the three exposure mode codes 0 to 2 are known. Anything else gives "".
    ''' </summary>
    Private Function SetExposureMode(val As UInt16) As String
        Select Case val
            Case 0
                Return "Auto"
            Case 1
                Return "Manual"
            Case 2
                Return "Auto bracket"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Two codes are known: 0 for auto and 1 for manual white balance.
    ''' </summary>
    Private Function SetWhiteBalance(val As UInt16) As String
        Select Case val
            Case 0
                Return "Auto"
            Case 1
                Return "Manual"
            Case Else
                Return ""
        End Select

    End Function

    ''' <summary>
    ''' Decodes a tag's bytes as ASCII, so any byte above 127 turns into '?'. An empty array gives
    ''' "".
    ''' </summary>
    Private Function toStrings(str As Byte()) As [String]
        Dim s As [String] = System.Text.Encoding.ASCII.GetString(str)
        ' Exif ASCII values end in a NUL byte. Trim removes NULs from both ends, but not from the
        ' middle of the text.
        s = s.Trim(New [Char]() {ControlChars.NullChar})
        Return s
    End Function

End Class

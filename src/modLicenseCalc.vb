Module modLicenseCalc
    ' Use bit-ops in vb to add a extra layer of obscurity but keep the program more simple.
    '   Mask32         is to defeat the overflow-error in case of 64-Bit-Floating point operations
    '   Lowest Byte  is a checksum. If a number of Chancesleft is smaller or bigger then a byte is this indicates an error.

    ' Licencecode für CompanyLicense: 243   233
    Private Const LIC_COUNTMAX As Integer = 255 ' 2 ^ 8 - 1, Byte Value

    Private Const Mask32 As Long = CLng(2 ^ 32) - 1        ' 2^32 -1

    ' Wrong values that can not be recovered produce a decrease of MonkeyTests. After n/a Monkeytest that
    '  value can not be corrected any more.
    Friend mChancesLeft As Integer = 3  ' Remaining monkey tests

    Friend IsLicensed As Boolean = False  ' Indicates whether the addin has been registered
    Friend IsCompanyLicense As Boolean = False  ' Indicates if license is a Company License
    Friend mLicensedOwner As String  ' Stores the name of the owner that registered the program
    Friend mLicenseCount As Integer ' Stores the number of Addins registered for the owner

    Private mlQuersumme As Long             ' Checksum
    Private lXOR As Long
    '**************************************************************************************

    '  Create a long value out of an EMail Address or any other string.
    Private Function BasisKey(ByVal sLicenseOwner As String) As Long

        ' Key table (100 values)
        Dim Altrondeck() As Integer = New Integer(99) {}


        Dim i As Integer
        Dim lKey As Long

        mlQuersumme = 0

        i = sLicenseOwner.Length
        ' Stop if Altrondeck is full
        If i > Altrondeck.Length Then
            i = Altrondeck.Length
        End If

        For n As Integer = 1 To i
            Dim c As Char = sLicenseOwner.Chars(n - 1)
            lKey += Altrondeck(n) * CLng(Convert.ToUInt16(c))
            mlQuersumme += CLng(Convert.ToUInt16(c))
        Next n

        ' Remove bit #16 --> value must be less than &H8000 = 32768
        '    This can lead to collisions but will produce more stability.
        mlQuersumme = mlQuersumme And &H7FFFL

        lXOR = mlQuersumme + (&H10000L * mlQuersumme And &H3FFFFFFFL) ' Keep the value smaller than 2^30

        BasisKey = lKey

    End Function

    '**************************************************************************************

    Private Function EncodeLicenseCount(ByVal lCount As Integer) As Integer

        EncodeLicenseCount = CInt(mlQuersumme * lCount * 100L Xor lXOR)

    End Function

    '**************************************************************************************

    Private Function DecodeLicenseCount(ByVal lKey As Long) As Integer
        Dim dblCount As Double

        dblCount = (lKey Xor lXOR) / CDbl(mlQuersumme) / 100
        If Int(dblCount) = dblCount And dblCount <= LIC_COUNTMAX And dblCount > 0 Then
            ' Test if the value makes sense. If an number != Checksum * 100 is shown the value must be corrupt.
            DecodeLicenseCount = CInt(dblCount)
        Else
            DecodeLicenseCount = 0 ' Corrupt license ==> 0 licenses 
        End If

    End Function

    '**************************************************************************************

    ' Calculate the value for LicenseCount based on string and key.
    Friend Sub CalcLicenseCount(ByVal sLicenseOwner As String, ByVal Key As String)
        Dim lKey As Long

        ' Default values: (user is still on probation)
        IsLicensed = False      ' The user is on probation
        IsCompanyLicense = False
        If (Not String.IsNullOrEmpty(Key)) Then
            If sLicenseOwner = "JonArbuckle" Then
                mLicenseCount = 0
            ElseIf sLicenseOwner = "board4all" Then
                mLicenseCount = 0
            Else
                lKey = UnformatKey(Key)
                mLicenseCount = DecodeLicenseCount((lKey - BasisKey(sLicenseOwner)) And Mask32)
            End If

            ' now validate the license according to the key and count
            If mLicenseCount > 0 Then
                IsLicensed = True
                If mLicenseCount >= 243 Then ' Sicherheitskorreotur weil 242 = -1, 
                    IsCompanyLicense = True
                    mLicenseCount = CInt(2 ^ (mLicenseCount - 241))
                End If

                If mLicenseCount = 240 Then
                    Try
                        Dim sYear As String = sLicenseOwner.Substring(0, 4)
                        Dim sMonth As String = sLicenseOwner.Substring(4, 2)
                        Dim sDay As String = sLicenseOwner.Substring(6, 2)
                        Dim iYear As Integer = Convert.ToInt32(sYear)
                        Dim iMonth As Integer = Convert.ToInt32(sMonth)
                        Dim iDay As Integer = Convert.ToInt32(sDay)
                        Dim dtToday As DateTime = Now
                        Dim dtTrialEnd As New DateTime(iYear, iMonth, iDay)
                        If dtTrialEnd.AddDays(1) > dtToday Then
                            mLicenseCount = 1
                        Else
                            mLicenseCount = 0
                            IsLicensed = False

                            clsMessage.ShowMessage(String.Format(ml_string(1404, "Trial period expired on {0:D}"), dtTrialEnd), MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                        End If
                    Catch ex As Exception
                        clsMessage.ShowMessage("Exception decoding end of trial period", MessageBoxButtons.OK, MessageBoxIcon.None, MessageBoxDefaultButton.Button1)
                        mLicenseCount = 0
                        IsLicensed = False
                    End Try

                End If
            End If
        End If

    End Sub

    '   User may have typed a formatted key. Strip it of formatting chars
    '   and to the lower cases. Then convert to Long for calculation
    '
    '   Key can be the output of a FormatKey() or
    '   user input that may be formatted sloppily
    Private Function UnformatKey(ByVal Key As String) As Long
        Dim sToken() As String = Key.Split("-"c)
        Dim l1, l2 As Integer

        If sToken.Length <> 2 Then
            UnformatKey = 0L
        Else
            Integer.TryParse(sToken(0), l1)
            Integer.TryParse(sToken(1), l2)
            UnformatKey = ((l1 * CLng(&H10000&)) + l2) And &HFFFFFFFF
        End If

    End Function

End Module

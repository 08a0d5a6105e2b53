Imports System.Windows.Forms

''' <summary>
''' Computes in-place radix-2 complex Fourier transforms on interleaved real and imaginary data. The
''' public entry points may apply a Welch window first. They set the shared field globalisign to 2
''' (forward) or -2 (inverse) through setisign2 and call rfft, which for those signs passes the data
''' straight to four1c. CFFT and ICFFT copy separate real and imaginary arrays into an interleaved
''' buffer and back. The inverse routines divide by the point count and the forward ones do not. FFT
''' and CFFT run registercheck first and return -1 on a runtime error.
''' </summary>
Public Class FFTX
    Public globalisign As Long
    Public M_RegKey As Long
    Private registerok As Boolean
    ''' <summary>
    ''' Setting the key also persists it with SaveSetting under fixed application, section and key
    ''' names. Reading returns only the field and does not load the saved value.
    ''' </summary>
    Public Property RegKey() As Long
        Get
            RegKey = M_RegKey
        End Get
        Set(ByVal Value As Long)
            M_RegKey = Value
            SaveSetting("NCS3", "Ran2", "Number", CStr(M_RegKey))
        End Set
    End Property

    Private Sub FFTX_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim trialmode As Long
        registerok = registercheck(DesignMode, trialmode)
    End Sub

    ''' <summary>
    ''' Only stores the sign for rfft. Its result is never assigned, so callers discard it and pass
    ''' the sign again.
    ''' </summary>
    Private Function setisign2(ByVal isign As Long) As Long
        globalisign = isign
    End Function

    ''' <summary>
    ''' Treats data as ntemp doubles. A nonzero isign replaces globalisign first, and signs 2 and -2
    ''' return 0 right after the complex transform of ntemp/2 points.
    ''' </summary>
    Private Function rfft(ByRef data() As Double, ByVal ntemp As Long, _
     ByVal isign As Long) As Long
        Dim theta As Double, wp1 As Double, wp2 As Double, wpi As Double, wpr As Double
        Dim wr As Double, wi As Double, wi1 As Double, wr1 As Double, wstpi As Double, wstpr As Double
        Dim c1 As Double, h1r As Double, h1i As Double, h2i As Double, h2r As Double
        Dim n As Long, i1 As Long, i2 As Long, i3 As Long, _
        i4 As Long, n4 As Double, j As Long, neg As Double
        Const pi As Double = Math.PI
        Dim nn As Long
        Dim c2 As Double
        Dim wtemp As Double
        c2 = 0.5
        If isign <> 0 Then globalisign = isign

        If (globalisign = 2) Then
            Call four1c(data, ntemp / 2, 1)
            rfft = 0
            Exit Function
        ElseIf (globalisign = -2) Then
            Call four1c(data, ntemp / 2, -1)
            rfft = 0
            Exit Function
        End If
        MsgBox("here")

        nn = ntemp
        theta = pi / (nn / 2.0#)
        MsgBox(theta)

        If (globalisign = 1) Then
            c1 = -0.5
            Call four1c(data, nn / 2, 1)
        Else
            c1 = 0.5
            theta = -theta
        End If
        wtemp = Math.Sin(0.5 * theta)
        wpr = -2.0# * wtemp * wtemp
        wpi = Math.Sin(theta)
        wr = 1.0# + wpr
        wi = wpi
        n = nn + 3

        For j = 2 To (nn / 4)
            i4 = 1 + (i3 = n - (i2 = 1 + (i1 = j + j - 1)))
            h1r = c2 * (data(i1) + data(i3))
            h1i = c2 * (data(i2) - data(i4))
            h2r = -c1 * (data(i2) + data(i4))
            h2i = c1 * (data(i1) - data(i3))
            data(i1) = h1r + wr * h2r - wi * h2i
            data(i2) = h1i + wr * h2i + wi * h2r
            data(i3) = h1r - wr * h2r + wi * h2i
            data(i4) = -h1i + wr * h2i + wi * h2r
            wr = (wtemp = wr) * wpr - wi * wpi + wr
            wi = wi * wpr + wtemp * wpi + wi
        Next j

        If (globalisign = 1) Then
            data(1) = (h1r = data(1)) + data(2)
            data(2) = h1r - data(2)
        Else
            data(1) = c2 * ((h1r = data(1)) + data(2))
            data(2) = c2 * (h1r - data(2))

            Call four1c(data, nn / 2, -1)
        End If
        rfft = 0
    End Function

    ''' <summary>
    ''' Transforms nn complex points held as 2*nn interleaved doubles in data1 from index 0, with
    ''' isign 1 or -1 picking the exponent sign. The work is done in a 1-based copy, and the result
    ''' is copied back at the end.
    ''' </summary>
    Private Function four1c(ByRef data1() As Double, ByVal nn As Long, ByVal isign As Long)
        Dim i As Long, j As Long, n As Long, m As Long, Mmax As Long, Istep As Long

        Dim wtemp As Double, wr As Double, wpr As Double
        Dim wpi As Double, wi As Double, theta As Double
        Dim tempr As Double, tempi As Double
        Dim data(nn * 2) As Double

        n = nn * 2
        For i = 1 To n
            data(i) = data1(i - 1)
        Next i

        ' Bit-reversal reordering: j tracks the bit-reversed position of point i, and each pair is
        ' swapped once, when j>i. For nn=4 only 0-based points 1 and 2 swap, at i=3 with j=5. This
        ' pairing, and the doubling of Mmax below, only line up when nn is a power of two.
        j = 1
        For i = 1 To n Step 2
            If (j > i) Then
                tempr = data(j)
                tempi = data(j + 1)
                data(j) = data(i)
                data(j + 1) = data(i + 1)
                data(i) = tempr
                data(i + 1) = tempi
            End If
            m = nn

            ' Strips the set leading bits of j from the top down, then adds the first clear one,
            ' which increments the reversed counter.
            While ((m >= 2) And (j > m))
                j = j - m
                m = m / 2
            End While

            j = j + m
        Next i
        Mmax = 2

        While (n > Mmax)
            Istep = Mmax * 2
            ' 6.28318530717959 is 2π, so theta is 2π over the current span, with the sign of
            ' isign.
            theta = 6.28318530717959 / (isign * Mmax)

            ' wpr = -2sin²(θ/2) = cos θ - 1 and wpi = sin θ. With these, the updates at the end of
            ' the m loop rotate w by θ without calling Sin or Cos on each step.
            wtemp = Math.Sin(0.5 * theta)
            wpr = -2.0# * wtemp * wtemp
            wpi = Math.Sin(theta)
            wr = 1.0#
            wi = 0.0#
            For m = 1 To Mmax Step 2
                For i = m To n Step Istep
                    j = i + Mmax

                    ' Butterfly: the second half times the twiddle w is subtracted into position j
                    ' and added into position i, doubling the length of the merged transforms on
                    ' each pass.
                    tempr = wr * data(j) - wi * data(j + 1)
                    tempi = wr * data(j + 1) + wi * data(j)
                    data(j) = data(i) - tempr
                    data(j + 1) = data(i + 1) - tempi
                    data(i) = data(i) + tempr
                    data(i + 1) = data(i + 1) + tempi

                Next i
                wtemp = wr
                wr = wr * wpr - wi * wpi + wr
                wi = wi * wpr + wtemp * wpi + wi
            Next m
            Mmax = Istep
        End While
        For i = 1 To n
            data1(i - 1) = data(i)
        Next
    End Function

    Private Function FFT2(ByRef Data() As Double, ByVal number_of_data As Long) As Long
        Dim i As Long
        Dim idum As Long
        'Windowing starts here
        If Window_Welch = True Then
            For i = 0 To number_of_data - 1
                Data(i * 2) = Data(i * 2) * (1 - ((i - 0.5 * (number_of_data - 1)) / (0.5 * (number_of_data - 1))) ^ 2)
                Data(i * 2 + 1) = Data(i * 2 + 1) * (1 - ((i - 0.5 * (number_of_data - 1)) / (0.5 * (number_of_data - 1))) ^ 2)
            Next i
        End If
        'Windowing ends here
        idum = setisign2(2)
        idum = 2
        FFT2 = rfft(Data, number_of_data * 2, idum)
    End Function

    ''' <summary>
    ''' Data must hold 2*number_of_data doubles, with the real part at even indexes and the
    ''' imaginary part at odd ones. The unscaled spectrum replaces it in the same layout.
    ''' </summary>
    Public Function FFT(ByRef Data() As Double, ByVal number_of_data As Long) As Long
        Dim i As Long
        Dim retcode As Long
        Dim idum As Long
        On Error GoTo calculationerror
        registerok = registercheck(DesignMode, retcode)
        ' A failed check only calls popupwarning, and the transform still runs.
        If Not registerok And Not retcode = 1 Then Call popupwarning(iseed)

        retcode = -1
        'Windowing starts here
        If Window_Welch = True Then
            ' The Welch window 1-((i-c)/c)² with c=(N-1)/2 weights both parts of point i. For N=5,
            ' c=2 gives the weights 0, 0.75, 1, 0.75 and 0.
            For i = 0 To number_of_data - 1
                Data(i * 2) = Data(i * 2) * (1 - ((i - 0.5 * (number_of_data - 1)) / (0.5 * (number_of_data - 1))) ^ 2)
                Data(i * 2 + 1) = Data(i * 2 + 1) * (1 - ((i - 0.5 * (number_of_data - 1)) / (0.5 * (number_of_data - 1))) ^ 2)
            Next i
        End If
        'Windowing ends here
        idum = setisign2(2)
        idum = 2
        FFT = rfft(Data, number_of_data * 2, idum)

        Exit Function
' A runtime error in the check, the window or the transform ends up here, and the result is -1.
calculationerror:
        FFT = -1

    End Function
    ''' <summary>
    ''' Inverse transform on the same interleaved layout. Dividing all 2N doubles by N makes FFT
    ''' followed by IFFT return the original data when windowing is off. There is no error handler
    ''' here, so errors reach the caller.
    ''' </summary>
    Public Function IFFT(ByRef Data() As Double, ByVal number_of_data As Long) As Long
        Dim idum As Long
        Dim retcode As Long

        idum = setisign2(-2)
        idum = -2
        IFFT = rfft(Data, number_of_data * 2, idum)
        Dim i As Long
        For i = 0 To number_of_data * 2 - 1
            Data(i) = Data(i) / number_of_data
        Next i
    End Function
    Private Function IFFT2(ByVal Data() As Double, ByVal number_of_data As Long) As Long
        Dim idum As Long

        idum = setisign2(-2)
        idum = -2
        IFFT2 = rfft(Data, number_of_data * 2, idum)
    End Function
    Public m_Window_Welch As Boolean
    ''' <summary>
    ''' Any nonzero value turns windowing on, and the getter then returns -1, which the = True tests
    ''' match. A value of 0 turns it off.
    ''' </summary>
    Public Property Window_Welch() As Long
        Get
            Window_Welch = m_Window_Welch
        End Get
        Set(ByVal Value As Long)
            m_Window_Welch = Value
        End Set
    End Property
    Private Function CFFT2(ByVal Datareal() As Double, ByVal Dataimaginary() As Double, ByVal number_of_data As Long) As Long


        Dim i As Long

        Dim idum As Long

        Dim Data((2 * number_of_data)) As Double

        'Windowing starts here
        For i = 0 To number_of_data - 1
            Data(i * 2) = Datareal(i)
            Data(i * 2 + 1) = Dataimaginary(i)
            If Window_Welch = True Then
                Data(i * 2) = Data(i * 2) * (1 - ((i - 0.5 * (number_of_data - 1)) / (0.5 * (number_of_data - 1))) ^ 2)
                Data(i * 2 + 1) = Data(i * 2 + 1) * (1 - ((i - 0.5 * (number_of_data - 1)) / (0.5 * (number_of_data - 1))) ^ 2)
            End If
        Next i
        'Windowing ends here
        idum = setisign2(2)
        idum = 2

        CFFT2 = rfft(Data, number_of_data * 2, idum)
        For i = 0 To number_of_data - 1

            Datareal(i) = Data(i * 2)

            Dataimaginary(i) = Data(i * 2 + 1)

        Next i

    End Function

    ''' <summary>
    ''' Real and imaginary parts come in separate arrays of at least number_of_data items and are
    ''' overwritten with the transform. The buffer's spare entries past 2N are never read by four1c.
    ''' </summary>
    Public Function CFFT(ByRef Datareal() As Double, ByRef Dataimaginary() As Double, ByVal number_of_data As Long) As Long


        Dim i As Long

        Dim idum As Long

        Dim retcode As Long

        Dim Data(2 * number_of_data + 10) As Double

        On Error GoTo calculationerror

        registerok = registercheck(DesignMode, retcode)
        If Not registerok And Not retcode = 1 Then Call popupwarning(iseed)

        'Windowing starts here
        retcode = -1
        For i = 0 To number_of_data - 1
            Data(i * 2) = Datareal(i)
            Data(i * 2 + 1) = Dataimaginary(i)
            If Window_Welch = True Then
                Data(i * 2) = Data(i * 2) * (1 - ((i - 0.5 * (number_of_data - 1)) / (0.5 * (number_of_data - 1))) ^ 2)
                Data(i * 2 + 1) = Data(i * 2 + 1) * (1 - ((i - 0.5 * (number_of_data - 1)) / (0.5 * (number_of_data - 1))) ^ 2)
            End If
        Next i
        'Windowing ends here
        idum = setisign2(2)
        idum = 2

        CFFT = rfft(Data, number_of_data * 2, idum)
        For i = 0 To number_of_data - 1

            Datareal(i) = Data(i * 2)

            Dataimaginary(i) = Data(i * 2 + 1)

        Next i

        Exit Function

calculationerror:

        CFFT = -1
    End Function
    ''' <summary>
    ''' Inverse of CFFT: the buffer is transformed with sign -2, and each part is divided by
    ''' number_of_data as it is copied back. There is no windowing and no error handler.
    ''' </summary>
    Public Function ICFFT(ByRef Datareal() As Double, ByRef Dataimaginary() As Double, ByVal number_of_data As Long) As Long


        Dim i As Long

        Dim idum As Long

        Dim Data(2 * number_of_data + 10) As Double
        For i = 0 To number_of_data - 1
            Data(i * 2) = Datareal(i)
            Data(i * 2 + 1) = Dataimaginary(i)
        Next i
        idum = setisign2(-2)
        idum = -2

        ICFFT = rfft(Data, number_of_data * 2, idum)

        For i = 0 To number_of_data - 1

            Datareal(i) = Data(i * 2) / number_of_data

            Dataimaginary(i) = Data(i * 2 + 1) / number_of_data

        Next i

    End Function
    ''' <summary>
    ''' Does the same work as ICFFT, using a buffer without the spare entries.
    ''' </summary>
    Private Function ICFFT2(ByRef Datareal() As Double, ByRef Dataimaginary() As Double, ByVal number_of_data As Long) As Long


        Dim i As Long

        Dim idum As Long

        Dim Data((2 * number_of_data)) As Double

        For i = 0 To number_of_data - 1

            Data(i * 2) = Datareal(i)

            Data(i * 2 + 1) = Dataimaginary(i)

        Next i

        idum = setisign2(-2)
        idum = -2

        ICFFT2 = rfft(Data, number_of_data * 2, idum)

        For i = 0 To number_of_data - 1

            Datareal(i) = Data(i * 2) / number_of_data

            Dataimaginary(i) = Data(i * 2 + 1) / number_of_data

        Next i

    End Function
End Class

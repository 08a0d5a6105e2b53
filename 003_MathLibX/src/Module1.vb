''' <summary>
''' Holds the shared seed and the check used by the fit control. registercheck reads a seed and a
''' key from stored settings, creates and saves a seed in design mode, and at run time compares the
''' key with values derived from the seed through getrandom.
''' </summary>
Module Module1
    Private Const BISON As Single = 53358
    Public iseed As Long
    ''' <summary>
    ''' A non-negative argument reseeds Rnd from the clock, so results vary, while a negative
    ''' argument makes Rnd repeat its value for that argument. The value is scaled by BISON and
    ''' rounded.
    ''' </summary>
    Public Function getrandom(ByVal iseed As Long) As Long
        Dim r As Single
        If iseed >= 0 Then
            Randomize()
            r = CSng((BISON * Rnd()))

        Else
            r = CSng((BISON * Rnd(iseed)))
        End If
        Return (CLng(r))
    End Function
    Public Sub popupwarning(ByVal iseed As Long)
        On Error GoTo err1
        Exit Sub
err1:

    End Sub
    Public Function registercheck(ByVal designmode As Boolean, ByRef delta As Long) As Boolean
        Dim registerval As VariantType
        Dim regvalue As Long
        Dim currenttime As Date
        currenttime = Now
        registerval = GetSetting("NCS3", "Ran1", "Number", CStr(0))
        If IsNumeric(registerval) Then
            iseed = CInt(registerval)
        Else
            iseed = 0

        End If
        registerval = GetSetting("NCS3", "Ran2", "Number", CStr(0))
        If IsNumeric(registerval) Then
            regvalue = CInt(registerval)
        Else
            regvalue = -1
        End If
        If iseed = 0 And designmode Then
            iseed = getrandom(10)
            SaveSetting("NCS3", "Ran1", "Number", CStr(iseed))
            Return (False)
        End If
        If iseed <> 0 And designmode = False Then

            ' On a mismatch, delta reports which of the next four seeds produces the stored key,
            ' or 0 if none does.
            If (getrandom(-iseed) <> regvalue) Then
                delta = 0
                If (getrandom(-(iseed + 1)) = regvalue) Then delta = 1
                If (getrandom(-(iseed + 2)) = regvalue) Then delta = 2
                If (getrandom(-(iseed + 3)) = regvalue) Then delta = 3
                If (getrandom(-(iseed + 4)) = regvalue) Then delta = 4


                Return (False)
            Else
                Return (True)
            End If

        End If

        Return (True)
    End Function


End Module

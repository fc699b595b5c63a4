''' <summary>
''' Converts a length among dots, inches and millimeters at a settable resolution, keeping three
''' text boxes in step and disabling OK whenever typed text won't parse or convert. The two
''' properties and the three Validating handlers all pass their value to UpdateValues, which
''' rewrites the boxes other than the source and, for inches or millimeters, recomputes the stored
''' dot count. Callers raise m_blnUpdating around that work so the handlers ignore Validating
''' meanwhile.
''' </summary>
Public Class frmDotCalculator

    Private Const MILLIMETERS_PER_INCH As Single = 25.4F

    Private m_intDotsPerInch As Integer
    Private m_intDots As Integer
    Private m_blnUpdating As Boolean

    Public Property DotsPerInch() As Integer
        Get
            Return m_intDotsPerInch
        End Get
        Set(ByVal Value As Integer)
            ' Recomputes inches and millimeters from the stored dots under the new resolution,
            ' e.g. 600 dots at 300 gives 2 and 50.8.
            m_intDotsPerInch = Value

            m_blnUpdating = True

            txtDots.Text = m_intDots.ToString
            UpdateValues(m_intDots, ValueSource.Dots)

            m_blnUpdating = False
        End Set
    End Property

    Public Property Dots() As Integer
        Get
            Return m_intDots
        End Get
        Set(ByVal Value As Integer)
            ' While DotsPerInch is zero or below, only the dots box changes until a positive
            ' resolution is set.
            m_intDots = Value

            m_blnUpdating = True

            txtDots.Text = m_intDots.ToString
            UpdateValues(m_intDots, ValueSource.Dots)

            m_blnUpdating = False
        End Set
    End Property

    Private Enum ValueSource
        Dots
        Inches
        Millimeters
    End Enum

    Private Sub txtDots_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtDots.Validating
        Dim decValue As Decimal

        If m_blnUpdating Then Return

        ' Unparsable text disables OK but leaves the other boxes and m_intDots as they were.
        If Decimal.TryParse(txtDots.Text, decValue) Then
            m_blnUpdating = True

            Try
                ' Rounds halves to even (2.5 gives 2); values beyond Int32 are refused like text
                ' that doesn't parse.
                m_intDots = Convert.ToInt32(decValue)
                UpdateValues(decValue, ValueSource.Dots)
            Catch ex As OverflowException
                butOk.Enabled = False
                ' Return still runs Finally, so the flag is cleared on overflow too.
                Return
            Finally
                m_blnUpdating = False
            End Try

            butOk.Enabled = True
        Else
            butOk.Enabled = False
        End If
    End Sub

    Private Sub txtInches_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtInches.Validating
        Dim decValue As Decimal

        If m_blnUpdating Then Return

        ' Here m_intDots is set inside UpdateValues, not by the handler.
        If Decimal.TryParse(txtInches.Text, decValue) Then
            m_blnUpdating = True

            Try
                ' A value whose dots fall beyond Int32 is refused like text that doesn't parse.
                UpdateValues(decValue, ValueSource.Inches)
            Catch ex As OverflowException
                butOk.Enabled = False
                Return
            Finally
                m_blnUpdating = False
            End Try

            butOk.Enabled = True
        Else
            butOk.Enabled = False
        End If
    End Sub

    Private Sub txtMillimeters_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles txtMillimeters.Validating
        Dim decValue As Decimal

        If m_blnUpdating Then Return

        If Decimal.TryParse(txtMillimeters.Text, decValue) Then
            m_blnUpdating = True

            Try
                ' A value whose dots fall beyond Int32 is refused like text that doesn't parse.
                UpdateValues(decValue, ValueSource.Millimeters)
            Catch ex As OverflowException
                butOk.Enabled = False
                Return
            Finally
                m_blnUpdating = False
            End Try

            butOk.Enabled = True
        Else
            butOk.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' A resolution of zero or below makes this do nothing, which also keeps Decimal.Divide from
    ''' dividing by zero.
    ''' </summary>
    Private Sub UpdateValues(ByVal decValue As Decimal, ByVal vsSource As ValueSource)
        If m_intDotsPerInch <= 0 Then Return

        Select Case vsSource
            Case ValueSource.Dots
                ' Inches stay Decimal while millimeters pass through Single, both shown with at
                ' most three decimals: 100 dots at 300 gives 0.333 and 8.467.
                txtInches.Text = Decimal.Divide(decValue, m_intDotsPerInch).ToString("0.###")
                txtMillimeters.Text = (Convert.ToSingle(Decimal.Divide(decValue, m_intDotsPerInch)) * MILLIMETERS_PER_INCH).ToString("0.###")
            Case ValueSource.Inches
                txtDots.Text = Decimal.Multiply(decValue, m_intDotsPerInch).ToString("0.###")
                txtMillimeters.Text = (Convert.ToSingle(decValue) * MILLIMETERS_PER_INCH).ToString("0.###")
                ' 1.5 inches at 300 gives 450 dots and 38.1 mm; past Int32 this throws
                ' OverflowException for the caller to catch.
                m_intDots = Convert.ToInt32(Decimal.Multiply(decValue, m_intDotsPerInch))
            Case ValueSource.Millimeters
                txtDots.Text = (Convert.ToSingle(decValue) / MILLIMETERS_PER_INCH * m_intDotsPerInch).ToString("0.###")
                txtInches.Text = (Convert.ToSingle(decValue) / MILLIMETERS_PER_INCH).ToString("0.###")
                ' CInt rounds the Single result and throws OverflowException when out of range;
                ' 25.4 mm at 300 gives 300 dots.
                m_intDots = CInt((Convert.ToSingle(decValue) / MILLIMETERS_PER_INCH * m_intDotsPerInch))
        End Select
    End Sub
End Class

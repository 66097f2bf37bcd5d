''' <summary>
''' Holds an eight-byte M-Bus selection pattern and tests MBusRecord values against it. The
''' constructor splits the bytes into a four-byte ID, a two-byte manufacturer code, a generation
''' byte and a medium byte, and reverses the byte order of the first two groups. matches runs the
''' ID, manufacturer, generation and medium checks in that order and stops at the first one that
''' fails. Any exception counts as no match. In the ID each selection nibble of F is a wildcard,
''' while the other fields are wildcards only when they are all ones.
''' </summary>
Public Class MBusSelection
    Dim m_Selected As Boolean
    ReadOnly Property Selected() As Boolean
        Get
            Return m_Selected
        End Get
    End Property

    Public ReadOnly Property IDBytes As Byte

    Public ReadOnly Property ManufBytes As Byte

    Public ReadOnly Property ID As String
        Get
            Return getIDString()
        End Get
    End Property

    ''' <summary>
    ''' SelBytes(0..3) are stored reversed, so the bytes 78 56 34 12 become 12 34 56 78 and ID
    ''' returns "12345678".
    ''' </summary>
    ReadOnly m_IdBytes() As Byte = New Byte(3) {}
    ReadOnly m_ManufBytes() As Byte = New Byte(1) {}
    Dim m_GenByte As Byte
    Dim m_MedByte As Byte

    Public Sub New()
        InitializeArrays(New Byte(7) {})
    End Sub
    Public Sub New(ByVal SelBytes() As Byte)
        InitializeArrays(SelBytes)
    End Sub

    Private Sub InitializeArrays(ByVal SelBytes() As Byte)
        ' Input of any other length is ignored, and every field keeps its initial value.
        If SelBytes.Length = 8 Then
            Dim iAryIndx As Integer
            For iAryIndx = 0 To m_IdBytes.Length - 1

                m_IdBytes(m_IdBytes.Length - iAryIndx - 1) = SelBytes(iAryIndx)
            Next

            For iAryIndx = 0 To m_ManufBytes.Length - 1
                m_ManufBytes(m_ManufBytes.Length - iAryIndx - 1) = SelBytes(iAryIndx + 4)
            Next

            m_GenByte = SelBytes(6)
            m_MedByte = SelBytes(7)
        End If
    End Sub
    Friend Sub Deselect()
        Try
            m_Selected = False
        Catch ex As Exception

        End Try
    End Sub
    Private Function getIDString() As String
        Try

            Dim iAryIndx As Integer
            Dim sRet As String = ""
            For iAryIndx = 0 To m_IdBytes.Length - 1
                ' Hex can return a single digit, so padding keeps two characters per byte.
                sRet &= Hex(m_IdBytes(iAryIndx)).PadLeft(2, "0"c)
            Next
            Return sRet
        Catch ex As Exception
            Return "????????"
        End Try

    End Function
    Friend Function matches(ByRef Cnt As MBusRecord) As Boolean
        Try

            ' Each check returns False on its own exceptions, so one bad record field cannot throw
            ' out of this method.
            If Not IDMatch(Cnt.ID) Then Return False
            If Not ManufMatch(Cnt.ManuCode) Then Return False
            If Not GenMatch(Cnt.Generation) Then Return False
            If Not MediaMatch(Cnt.MedCode) Then Return False
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function IDMatch(ByVal lID As Long) As Boolean

        Dim bMatch As Boolean = True
        Try
            Dim bID() As Byte = getIDBytes(lID)

            Dim i As Integer

            ' Walks the eight nibbles: an even i takes the low nibble of byte i \ 2 and an odd i
            ' takes its high nibble. With the selection 12 34 56 7F and the ID 0x12345678, byte 3
            ' compares 7F with 78. Its low nibble F is skipped and its high nibbles 7 and 7 agree,
            ' so the ID matches.
            For i = 0 To m_IdBytes.Length * 2 - 1
                Dim bSelByte As Byte = m_IdBytes(i \ 2)
                Dim bIDByte As Byte = bID(i \ 2)
                If i Mod 2 = 0 Then
                    'low side
                    bIDByte = bIDByte And &HF
                    bSelByte = bSelByte And &HF
                Else
                    'high side
                    bIDByte = (bIDByte And &HF0) >> 4
                    bSelByte = (bSelByte And &HF0) >> 4
                End If
                If bSelByte = &HF Then Continue For
                If bSelByte = bIDByte Then Continue For
                bMatch = False
                Exit For
            Next
            Return bMatch
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function getIDBytes(ByRef LongID As Long) As Byte()
        Dim vRetArry() As Byte = New Byte(3) {}
        Try

            ' Only the lowest four bytes of the Long are used, reversed as in InitializeArrays.
            ' This assumes BitConverter returns little-endian bytes.
            Dim bArry() As Byte = BitConverter.GetBytes(LongID)
            Dim iX As Integer
            For iX = 0 To m_IdBytes.Length - 1
                vRetArry(m_IdBytes.Length - iX - 1) = bArry(iX)
            Next
            Return vRetArry
        Catch ex As Exception
            Return vRetArry
        End Try
    End Function


    Private Function ManufMatch(ByVal iManufCode As Integer) As Boolean
        Try

            ' m_ManufBytes holds SelBytes(5), the high byte, first. Only FFFF as a whole is a
            ' wildcard.
            Dim iSelManufCode As Integer = CInt(m_ManufBytes(0)) * 256 + m_ManufBytes(1)
            If iSelManufCode = &HFFFF Then Return True ' wild card
            If iSelManufCode = iManufCode Then Return True
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function


    Private Function GenMatch(ByVal sGen As String) As Boolean
        Dim iGen As Integer = 0
        Try
            If sGen.Length > 0 Then
                ' Empty or non-numeric text leaves iGen at 0. Numeric text that is not an integer,
                ' such as "1.5", makes Convert throw, which returns False.
                If IsNumeric(sGen) Then iGen = Convert.ToInt32(sGen)
            End If
            If m_GenByte = &HFF Then Return True ' wild card
            If m_GenByte = iGen Then Return True
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function
    Private Function MediaMatch(ByVal sMedia As String) As Boolean
        Try

            If m_MedByte = &HFF Then Return True ' wild card
            ' The medium text is compared numerically, so "7" matches byte 7. Non-numeric text
            ' makes CDbl throw, which returns False.
            If m_MedByte = CDbl(sMedia) Then Return True
            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class

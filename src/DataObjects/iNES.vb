Namespace DataObjects

    ''' <summary>
    ''' An iNES image as read from its file: the 16-byte header, then the PRG-ROM banks.
    ''' </summary>
    Public Class iNES

        Private m_Data() As Byte

        Public Sub New(ByVal Data() As Byte)
            m_Data = Data
        End Sub

        ''' <summary>
        ''' The whole file, header included. The PRG-ROM starts at &amp;H10.
        ''' </summary>
        Public ReadOnly Property Data() As Byte()
            Get
                Return m_Data
            End Get
        End Property

        ''' <summary>
        ''' The number of 16 KB PRG-ROM banks, from header byte 4.
        ''' </summary>
        Public ReadOnly Property PRGROM() As Integer
            Get
                Return m_Data(4)
            End Get
        End Property

    End Class

End Namespace

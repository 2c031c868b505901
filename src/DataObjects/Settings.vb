Namespace DataObjects

    ''' <summary>
    ''' Options that Disassemble reads.
    ''' </summary>
    Public Class Settings

        ''' <summary>
        ''' X816 is the default, so DASM output needs Main's second argument or a caller setting
        ''' this property.
        ''' </summary>
        Private m_iOutputtype As Resource.OUTPUTYPE = Resource.OUTPUTYPE.X816
        Public Property OutputType() As Resource.OUTPUTYPE
            Get
                Return m_iOutputtype
            End Get
            Set(ByVal value As Resource.OUTPUTYPE)
                Me.m_iOutputtype = value
            End Set
        End Property

    End Class

End Namespace

''' <summary>
''' Holds a from/to date pair and the whole number of days between them, computed once when it is
''' constructed.
''' </summary>
Public Class CReadingPeriod

    Private m_fromDate As DateTime
    Private m_toDate As DateTime
    Private m_numOfDays As Integer
    Public Sub New(ByVal _fromDate As DateTime, ByVal toDate As DateTime)
        m_fromDate = _fromDate
        m_toDate = toDate
        m_numOfDays = Period()
    End Sub

    Private Function Period() As Integer
        ' TimeSpan.Days drops the partial day, so 1.5 days gives 1; a toDate before fromDate gives
        ' a negative count.
        Return (m_toDate - m_fromDate).Days
    End Function

    Public ReadOnly Property FromDate() As DateTime
        Get
            Return m_fromDate
        End Get
    End Property

    Public ReadOnly Property ToDate() As DateTime
        Get
            Return m_toDate
        End Get
    End Property

    Public ReadOnly Property NumOfDays() As Integer
        Get
            Return m_numOfDays
        End Get
    End Property


End Class

''' <summary>
''' A module's licence. The module is in trial mode unless the licence server confirms its licence;
''' its trial starts on the first check of its section (the date is saved under the section as
''' TrialStart) and lasts 30 days.
''' </summary>
Public Class CActivation
    Private Const m_trialDays As Integer = 30

    Private m_licensed As Boolean
    Private m_daysLeft As Integer

    Public Sub New(ByVal section As String, ByVal addInId As Integer)
        Dim started As Date
        Dim saved As String

        m_licensed = New CLicenceServer().ConfirmLicence(section, addInId)

        saved = GetSetting(CYSUtil.YSUtil_GetAppTitle(), section, "TrialStart", "")
        If saved = "" Then
            saved = Today.ToString("yyyy-MM-dd")
            SaveSetting(CYSUtil.YSUtil_GetAppTitle(), section, "TrialStart", saved)
        End If
        ' A start date that can't be read leaves no days; one in the future gives no more than 30.
        If Date.TryParseExact(saved, "yyyy-MM-dd", CultureInfo.InvariantCulture, DateTimeStyles.None, started) Then
            m_daysLeft = Math.Max(0, Math.Min(m_trialDays, m_trialDays - (Today - started).Days))
        End If
    End Sub

    Public ReadOnly Property IsInTrialMode As Boolean
        Get
            Return Not m_licensed
        End Get
    End Property

    Public ReadOnly Property DaysLeftInTrial As Integer
        Get
            Return m_daysLeft
        End Get
    End Property
End Class

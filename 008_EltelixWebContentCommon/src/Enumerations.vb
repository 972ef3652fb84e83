''' <summary>
''' Groups three public enumerations nested inside one class, so callers name them as
''' Enumerations.EmailType and so on; the class holds no state or methods.
''' </summary>
Public Class Enumerations

  ''' <summary>
  ''' Members have no explicit values, so they number from 0 in declared order; inserting or
  ''' reordering a member shifts the value of every member after it.
  ''' </summary>
  Public Enum EmailType
    Blast
    Acknowledgement
    Newsletter
    Campaign
    FundraiserBlast
    Chapter
    PersonalPageBlast
    ProjectAppealBlastTest
    ProjectAppealBlastFinal
    ProjectAppealSeed
    SignupNotification
    DonationNotification
    PageSharing
    SiteNotification
    ECard
    BlastTest
    BBDM
    Schedule
    CustomAcknowledgment
    Sponsorship
    AdvocacyTarget
    FAFParticipantCommunication
  End Enum

  ''' <summary>
  ''' Each value is a distinct power of two, so values can be combined into a bit mask. All is its
  ''' own bit (512), not the union of the others.
  ''' </summary>
  Public Enum EInfinityGiftType
    Gift = 1
    Pledge = 2
    RecurringGift = 4
    MatchingGiftClaim = 8
    PledgePayment = 16
    RecurringGiftPayment = 32
    EventRegistration = 64
    MembershipFee = 128
    MatchingGiftPayment = 256
    All = 512
    SponsorshipRecurringGift = 1024
    SponsorshipRecurringGiftPayment = 2048
  End Enum

  ''' <summary>
  ''' Values are set explicitly and are not in declared order, so the numbers, not the positions,
  ''' carry meaning; a new status needs an unused number such as 19.
  ''' </summary>
  Public Enum EmailJobStatus
    Created = 0
    Prepared = 2
    Processing = 3
    Processed = 12
    NoValidRecipients = 5
    Exceptions = 8
    Uploading = 11
    UploadRetry = 13
    Accepted = 4
    Active = 6
    Completed = 7
    Stopped = 15
    ExceptionOnServer = 14
    NoStatus = 9
    QueuedDeprecated = 1
    AcknowledgementDeprecated = 10
    ProcessingConditionalJobs = 16
    RefreshingLists = 17
    ConditionalContentPartialSuccess = 18
  End Enum

End Class

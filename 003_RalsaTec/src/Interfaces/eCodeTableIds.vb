' Code table ids: the internal tables take negative ids from -1000 to -1005, and the others take
' positive ids, mostly in the 5000s but with small ones such as Country 5 and Degree 6.
Namespace Interfaces
''' <summary>
''' Enumeration of user defined code tables identifiers.
''' </summary>
Public Enum eCodeTableIds
#Region " Internal Codetables "
    ''' <summary>
    ''' Negative ids in this region keep internal tables apart from the positive ones.
    ''' </summary>
    Gender = -1000
    EmailPhoneTypes = -1001
    PhoneTypes = -1002
    ConstituentOrOganization = -1003
    WebSitePhoneTypes = -1004
    EventCategory = -1005
#End Region

    MaritalStatus = 5018
    Industry = 5005
    Profession = 5006
    Title = 5013
    Suffix = 5012
    Country = 5
    NZSuburb = 5050
    NZCity = 5051
    County = 5001
    State = 5049
    SchoolName = 5010
    SchoolType = 5011
    MajorMinor = 5079
    Degree = 6
    SubjectOfStudy = 57
    Department = 29
    Faculty = 11
    ClassOfDegree = 58
    EducationStatus = 5080
    Income = 8
    Target = 13

End Enum
End Namespace

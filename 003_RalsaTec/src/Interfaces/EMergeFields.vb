' Flags for merge field groups that combine with Or; for example, Profile Or Donation is 3.
Namespace Interfaces
<Flags()>
Public Enum EMergeFields
    None = 0
    Profile = 1
    Donation = 2
    UserRegistration = 4
End Enum
End Namespace

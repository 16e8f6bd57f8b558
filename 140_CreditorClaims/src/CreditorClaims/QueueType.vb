Namespace CreditorClaims
''' <summary>
''' The register queues CreditorClaimRegistry's claim list treats apart (the values CreditorRegistryView compares the
''' filter's queue with): BFL, the queue of a citizen debtor's register, and NotBFL, the third queue
''' that a builder debtor's register splits.
''' </summary>
Public Enum QueueType As Byte
    NotBFL = 3
    BFL = 10
End Enum
End Namespace

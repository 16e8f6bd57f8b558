''' <summary>
''' The queues of the register of claims by number, as CreditorRegistry.queue stores them; 032's
''' collateral-expense controller describes a payment by its queue with these.
''' </summary>
Public Enum ClaimQueueEnum
    FirstQueue = 1
    ThirdQueue = 3
End Enum

''' <summary>
''' The offset of the current claims' queues: CreditorRegistry.queue 11 to 15 less Current gives their
''' number 1 to 5 (CreditorRegistryQueueType).
''' </summary>
Public Enum OldClaimQueueEnum
    Current = 10
End Enum

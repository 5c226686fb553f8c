''' <summary>
''' Names four error modes: break at once, drop the batch, drop the item, or validate only.
''' </summary>
Public Enum ECbrBehaviourOnError
    ECbrBreakImmediately
    ECbrDropBatch
    ECbrDropItem
    ECbrValidateOnly
End Enum

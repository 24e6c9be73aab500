' Contract for one patch: whether it applies, its current state, and applying or undoing it.
Namespace Patch
    Interface IPatch
        ReadOnly Property Applies() As Boolean
        ReadOnly Property IsPatched() As Boolean
        ReadOnly Property IsOriginal() As Boolean

        Function Patch() As Boolean

        Function Restore() As Boolean
    End Interface
End Namespace

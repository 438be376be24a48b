Public Interface IOnMoveNext
    '## Defines an entry point that can be used when moving on from one wizard step to the next.

    Function DoMoveNext() As Boolean

End Interface

Namespace General

End Namespace

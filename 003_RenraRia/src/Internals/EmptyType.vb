' Declares a sealed, assembly-internal class with no members.
Namespace Internals
Friend NotInheritable Class EmptyType
End Class
End Namespace

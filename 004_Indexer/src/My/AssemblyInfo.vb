Imports System.Runtime.CompilerServices

' The tests reach the dialogs' controls, which the designers declare Friend.
<Assembly: InternalsVisibleTo("Indexer.Tests")>

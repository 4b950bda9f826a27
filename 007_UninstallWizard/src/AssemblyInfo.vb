' The wizard's classes are Friend; the tests (tests/UninstallTests.vb) drive them.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("Tests")>

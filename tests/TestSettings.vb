Imports Xunit

' The suite's programs keep process-wide state (cSPI, the registry, the DBInfo file), as one program does:
' the test classes run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

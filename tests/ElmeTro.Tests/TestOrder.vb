Imports Xunit

' The program's forms and modules keep shared state (open forms, the local database, the XMPP roster), so test classes run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The tests share the program's one database connection, main window and forms' thread.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' The tests share one PostgreSQL database, Mono's registry and the event log: run them one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Tests share the program's folders (and, in process, the test host's StartupPath): run them one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Die Tests teilen den Zustand des Programms (Module, Programmordner): nacheinander ausführen
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

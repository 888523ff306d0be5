<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: DataPickup.Tests.DesktopFolder>

using System;
using Xunit;

namespace CoreLibraries.Tests
{
	public unsafe class ModuleTests
	{
		private class CTarget : IDisposable
		{
			public void Dispose()
			{
			}
		}

		// The handle slot holds a GC handle whose target is set, read and freed.
		[Fact]
		public void HandleSlot_KeepsItsTargetUntilFreed()
		{
			m root;
			Assert.True(Module.CreateHandle(&root) == &root);
			Assert.NotEqual(0, *(int*)&root);
			Assert.Null(Module.GetHandleTarget(&root));
			Assert.Null(Module.ReadHandleTarget(&root));

			CTarget target = new CTarget();
			Assert.True(Module.SetHandleTarget(&root, target) == &root);
			GC.Collect();
			Assert.Same(target, Module.GetHandleTarget(&root));
			Assert.Same(target, Module.ReadHandleTarget(&root));

			Module.FreeHandle(&root);
			Assert.Equal(0, *(int*)&root);
		}

		// A wrapper's handle lives at byte 48 and is freed with it.
		[Fact]
		public void DestroyWrapper_FreesTheHandleAtByte48()
		{
			CSmallWrapper wrapper;
			m* root = (m*)((byte*)&wrapper + 48);
			Module.SetHandleTarget(Module.CreateHandle(root), new CTarget());

			Module.DestroyWrapper(&wrapper);
			Assert.Equal(0, *(int*)root);
		}

		// What needs no Windows DLL: the server answers, the Init pass-throughs hand back their
		// instance, and a success code raises nothing.
		[Fact]
		public void ServerAndPassThroughs_RunWithoutWindows()
		{
			Assert.Equal(1, Module.MyCanUnloadNow());
			CMyClassFactory factory;
			Assert.Equal(0, Module.LockServer(&factory, 1));
			Assert.Equal(0, Module.LockServer(&factory, 0));

			IViewObject2 view;
			Assert.True(Module.InitViewObject2(&view) == &view);
			IOleInPlaceActiveObject active;
			Assert.True(Module.InitOleInPlaceActiveObject(&active) == &active);
			IPersistStreamInit persist;
			Assert.True(Module.InitPersistStreamInit(&persist) == &persist);
			IDispatch dispatch;
			Assert.True(Module.InitDispatch(&dispatch) == &dispatch);
			IClassFactory classFactory;
			Assert.True(Module.InitClassFactory(&classFactory) == &classFactory);

			Module.CheckError(0);
			Module.CheckError(1);
		}
	}
}

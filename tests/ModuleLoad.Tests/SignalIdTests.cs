/*
 * Calls into SignalId through raw pointers and stack buffers to check its subgroup and ID-info
 * linked lists, SNR filtering and power arithmetic, then checks how ModuleLoad's handler exception
 * survives binary serialisation and how DomainShutdownHandlers orders its handlers. List heads and
 * next links are read as integers and cast to node pointers, with 0 ending a list.
 */
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization.Formatters.Binary;
using ModuleLoad;
using SignalIdCpp;
using Xunit;

public unsafe class SignalIdTests
{
	private readonly SignalId id = new SignalId();

	[Fact]
	public void SubGroupListAppendsInOrderAndCleans()
	{
		SubGrpList list;
		id.InitSubGrpList(&list);
		float* sig = stackalloc float[] { -50f, -40f };
		int* idx = stackalloc int[] { 7, 8 };
		// AppendSubGrpList returns 0 on success; the second call passes pointers one element in,
		// so its node gets -40 and index 8.
		Assert.Equal(0, id.AppendSubGrpList(&list, sig, idx, 2));
		Assert.Equal(0, id.AppendSubGrpList(&list, sig + 1, idx + 1, 1));
		Assert.Equal(2, list.Count);
		SubGrpNode* first = (SubGrpNode*)list.Head;
		SubGrpNode* second = (SubGrpNode*)first->Next;
		// The first node holds both signal values, so index 1 reads -40.
		Assert.Equal(-40f, ((float*)first->SubGrp.SigInDBm)[1]);
		Assert.Equal(8, ((int*)second->SubGrp.OriginalIdx)[0]);
		Assert.Equal(0, second->Next);
		id.CleanSubGrp(&first->SubGrp);
		Assert.Equal(0, id.CleanSubGrpList(&list));
		Assert.Equal(0, list.Head);
		Assert.Equal(0, list.Count);
	}

	[Fact]
	public void RemoveLowSnrDropsEntriesUnder10dBAndKeepsOrder()
	{
		IDInfoList list;
		id.InitIDInfoList(&list);
		float[] snr = { 3f, 12f, 9.9f, 10f, 25f };
		for (int i = 0; i < snr.Length; i++)
		{
			sbyte* name = stackalloc sbyte[] { (sbyte)('A' + i), 0 };
			// Each entry gets a one-letter name and CenterFreq 5000 + i, so the kept list names
			// both the entry and its position.
			id.AppendIDInfoNodeToList(&list, name, 1000 + i, 5000 + i, 0, snr[i], 0, 1, -20f);
		}
		id.RemoveLowSNR(&list);
		var kept = new List<string>();
		for (IDInfoNode* n = (IDInfoNode*)list.Head; n != null; n = (IDInfoNode*)n->Next)
			kept.Add(new string(n->Info.Name) + n->Info.CenterFreq);
		// SNRs 3 and 9.9 are dropped, while 10 exactly is kept with 12 and 25, in their original
		// order.
		Assert.Equal(new[] { "B5001", "D5003", "E5004" }, kept);
		Assert.Equal(3, list.Count);
	}

	[Fact]
	public void PowerMaths()
	{
		Assert.Equal(0.001f, id.DBmToWatt(0f), 6);
		Assert.Equal(30f, id.WattToDBm(1f), 4);
		// Zero watts gives -60 dBm rather than negative infinity.
		Assert.Equal(-60f, id.WattToDBm(0f), 4);
		float* values = stackalloc float[] { -10f, -20f, -30f };
		// The mean is taken on the dBm values: (-10 - 20 - 30) / 3 = -20.
		Assert.Equal(-20f, id.CalcMean(values, 3), 4);
		int* noise = stackalloc int[] { 2, 5, 9 };
		// The range 4..6 contains noise index 5 and gives 1; 6..8 contains none of 2, 5 and 9 and
		// gives 0.
		Assert.Equal(1, id.NeighboringDecider(4, 6, noise, 3));
		Assert.Equal(0, id.NeighboringDecider(6, 8, noise, 3));
	}

	[Fact]
	public void HandlerExceptionKeepsNestedExceptionThroughSerialisation()
	{
		var original = new ModuleLoadExceptionHandlerException("load", new IOException("primary"), new InvalidDataException("nested"));
		var formatter = new BinaryFormatter();
		using var stream = new MemoryStream();
		formatter.Serialize(stream, original);
		stream.Position = 0;
		var copy = (ModuleLoadExceptionHandlerException)formatter.Deserialize(stream);
		Assert.Equal("nested", copy.NestedException.Message);
		Assert.Contains("--- Start of nested exception ---", copy.ToString());
	}

	[Fact]
	public void ShutdownHandlersRunLastRegisteredFirst()
	{
		var order = new List<int>();
		DomainShutdownHandlers.Instance.RegisterHandler((s, e) => order.Add(1));
		DomainShutdownHandlers.Instance.RegisterHandler((s, e) => order.Add(2));
		// OnDomainShutdown is non-public, so it is called by reflection with a null sender.
		typeof(DomainShutdownHandlers).GetMethod("OnDomainShutdown", BindingFlags.Instance | BindingFlags.NonPublic)
			.Invoke(DomainShutdownHandlers.Instance, new object[] { null, System.EventArgs.Empty });
		Assert.Equal(new[] { 2, 1 }, order);
	}
}

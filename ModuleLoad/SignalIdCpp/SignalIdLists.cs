using System;
using System.Runtime.InteropServices;

namespace SignalIdCpp;

/// <summary>List head: first node at +0, node count at +4 (the sub-group list).</summary>
[StructLayout(LayoutKind.Explicit, Size = 8)]
public struct SubGrpList
{
	[FieldOffset(0)] public int Head;
	[FieldOffset(4)] public int Count;
}

/// <summary>List head: first node at +0, node count at +4 (the ID-info list).</summary>
[StructLayout(LayoutKind.Explicit, Size = 8)]
public struct IDInfoList
{
	[FieldOffset(0)] public int Head;
	[FieldOffset(4)] public int Count;
}

/// <summary>Sub-group: owned copies of the levels (+0) and original indexes (+4), their length (+8).</summary>
[StructLayout(LayoutKind.Explicit, Size = 12)]
public struct SubGrp
{
	[FieldOffset(0)] public int SigInDBm;
	[FieldOffset(4)] public int OriginalIdx;
	[FieldOffset(8)] public int ArrySize;
}

/// <summary>Sub-group list node: a sub-group followed by the next link at +12.</summary>
[StructLayout(LayoutKind.Explicit, Size = 16)]
public struct SubGrpNode
{
	[FieldOffset(0)] public SubGrp SubGrp;
	[FieldOffset(12)] public int Next;
}

/// <summary>Signal ID information without the list link.</summary>
[StructLayout(LayoutKind.Explicit, Size = 72)]
public unsafe struct IDInfo
{
	[FieldOffset(0)] public fixed sbyte Name[31];
	[FieldOffset(32)] public int LowSNR;
	[FieldOffset(40)] public int CarrierCnt;
	[FieldOffset(44)] public int Interference;
	[FieldOffset(48)] public long BW;
	[FieldOffset(56)] public long CenterFreq;
	[FieldOffset(64)] public float SigNoiseDiff;
	[FieldOffset(68)] public float ChannelPwr;
}

/// <summary>ID-info list node: the fields of IDInfo followed by the next link at +72.</summary>
[StructLayout(LayoutKind.Explicit, Size = 80)]
public struct IDInfoNode
{
	[FieldOffset(0)] public IDInfo Info;
	[FieldOffset(72)] public int Next;
}

public unsafe partial class SignalId
{
	public void InitSubGrp(SubGrp* udpSubGrp, float* fpSigInDBm, int* ipOriginalIdx, int iArrySize)
	{
		float* sig = (float*)CRuntime.calloc((uint)iArrySize, 4u);
		int* idx = (int*)CRuntime.calloc((uint)iArrySize, 4u);
		for (int i = 0; i < iArrySize; i++)
		{
			if (sig != null) sig[i] = fpSigInDBm[i];
			if (idx != null) idx[i] = ipOriginalIdx[i];
		}
		*(int*)((byte*)udpSubGrp + 0) = (int)sig;
		*(int*)((byte*)udpSubGrp + 4) = (int)idx;
		*(int*)((byte*)udpSubGrp + 8) = iArrySize;
	}

	public void DeleteIDInfoNodeFromList(IDInfoList* udpList, IDInfoNode* udpNode)
	{
		IDInfoNode* prev = null;
		for (IDInfoNode* i = (IDInfoNode*)(*(int*)((byte*)udpList + 0)); i != null; i = (IDInfoNode*)(*(int*)((byte*)i + 72)))
		{
			if (i == udpNode)
			{
				int next = *(int*)((byte*)i + 72);
				if (prev == null)
				{
					*(int*)((byte*)udpList + 0) = next;
				}
				else
				{
					*(int*)((byte*)prev + 72) = next;
				}
				CRuntime.free(i);
				*(int*)((byte*)udpList + 4) = *(int*)((byte*)udpList + 4) - 1;
				return;
			}
			prev = i;
		}
	}
}

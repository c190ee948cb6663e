/*
 * Processes a spectrum held in static lists of levels and matching frequencies. Moving-average
 * filters smooth the levels in place and shrink the working length. Band power is summed in watts
 * and reported in dBm. Results are kept in native singly linked lists of IDInfo and SubGrp nodes,
 * reached through fixed byte offsets with 32-bit pointers stored as ints. Each list header holds
 * the head at offset 0 and the count at offset 4. Append calls walk to the tail and raise the
 * count, clean calls free nodes and reset the header, and RemoveLowSNR filters an IDInfo list.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;
using System.Runtime.ConstrainedExecution;
using System.Runtime.InteropServices.ComTypes;
using System.Runtime.Versioning;
using System.Security;
using System.Security.Cryptography;
using System.Security.Policy;
using System.Security.Principal;
using System.Xml.Serialization;

namespace SignalIdCpp;

public unsafe partial class SignalId
{
	/// <summary>
	/// Signal levels in dBm, static and so shared by every SignalId instance. The filters overwrite
	/// it in place, and CalcChannelPwr converts its entries from dBm to watts.
	/// </summary>
	private static List<float> SigArry;

	/// <summary>
	/// Frequencies paired index for index with SigArry. The filters shift it left so each smoothed
	/// level keeps the frequency of its window's last sample.
	/// </summary>
	private static List<float> FreqInHz;

	private int iWorkIdx;

	/// <summary>
	/// Count of valid entries in SigArry and FreqInHz. Each filter pass lowers it by the window
	/// size minus one, while the lists' own counts stay unchanged.
	/// </summary>
	private int ArryLen;

	private static int DefaultArryLen;

	/// <summary>
	/// Number of bins that CalcChannelPwr maps frequencies onto; it stays 551 and does not follow
	/// ArryLen.
	/// </summary>
	private static int SpectrumLen;

	private int iWorkCnt;

	private float fWorkLevel;

	static SignalId()
	{
		DefaultArryLen = 551;
		SigArry = new List<float>();
		FreqInHz = new List<float>();
		SpectrumLen = 551;
	}

	public SignalId()
	{
	}

	/// <summary>
	/// Frees the two buffers whose pointers sit at offsets 0 and 4 of the SubGrp; the SubGrp block
	/// itself is not freed.
	/// </summary>
	public void CleanSubGrp(SubGrp* udpCleanee)
	{
		CRuntime.free((void*)(*(int*)udpCleanee));
		CRuntime.free((void*)(*(int*)((nint)udpCleanee + 4)));
	}

	public void InitSubGrpList(SubGrpList* udpObj)
	{
		*(int*)((byte*)udpObj + 0) = 0;
		*(int*)((byte*)udpObj + 4) = 0;
	}

	/// <summary>
	/// Returns 1 if the 16-byte node cannot be allocated and 0 otherwise. The node begins with its
	/// SubGrp, so it is filled through InitSubGrp, and its next pointer at offset 12 is zeroed to
	/// mark it as the tail.
	/// </summary>
	public int AppendSubGrpList(SubGrpList* udpList, float* fpSigInDBm, int* ipOriginalIdx, int iArrySize)
	{
		SubGrpNode* node = (SubGrpNode*)CRuntime.calloc(1u, 16u);
		if (node == null)
		{
			return 1;
		}
		InitSubGrp((SubGrp*)node, fpSigInDBm, ipOriginalIdx, iArrySize);
		*(int*)((byte*)node + 12) = 0;
		// A count of 0 means an empty list, so the node becomes the head. Otherwise the walk stops
		// at the node whose next is 0 and links the new node there, which takes time linear in the
		// list length.
		if (*(int*)((byte*)udpList + 4) == 0)
		{
			*(int*)((byte*)udpList + 0) = (int)node;
		}
		else
		{
			for (SubGrpNode* cursor = (SubGrpNode*)(*(int*)((byte*)udpList + 0)); cursor != null; cursor = (SubGrpNode*)(*(int*)((byte*)cursor + 12)))
			{
				if (*(int*)((byte*)cursor + 12) == 0)
				{
					*(int*)((byte*)cursor + 12) = (int)node;
					break;
				}
			}
		}
		*(int*)((byte*)udpList + 4) = *(int*)((byte*)udpList + 4) + 1;
		return 0;
	}

	/// <summary>
	/// Reads each node's next pointer before freeing it, because the link cannot be read once the
	/// node is freed. CleanSubGrp is not called here, so buffers held by each node's SubGrp are
	/// left as they are. The header is then reset to empty.
	/// </summary>
	public int CleanSubGrpList(SubGrpList* udpList)
	{
		SubGrpNode* cursor = (SubGrpNode*)(*(int*)((byte*)udpList + 0));
		while (cursor != null)
		{
			SubGrpNode* node = cursor;
			cursor = (SubGrpNode*)(*(int*)((byte*)cursor + 12));
			CRuntime.free(node);
		}
		*(int*)((byte*)udpList + 0) = 0;
		*(int*)((byte*)udpList + 4) = 0;
		return 0;
	}

	public int InitIDInfo_old(IDInfo* udpRecepient, sbyte* cpName, long llBW, long llCenterFreq, int iLowSNRFlag, float fSigNoiseDiff, int iInterferenceFlag)
	{
		int num = 0;
		while (num < 30)
		{
			sbyte b = *(sbyte*)((byte*)cpName + num);
			if (b == 0)
			{
				break;
			}
			*(sbyte*)((byte*)udpRecepient + num) = b;
			num++;
		}
		*(sbyte*)((byte*)udpRecepient + num) = 0;
		*(long*)((byte*)udpRecepient + 48) = llBW;
		*(long*)((byte*)udpRecepient + 56) = llCenterFreq;
		*(int*)((byte*)udpRecepient + 32) = iLowSNRFlag;
		*(int*)((byte*)udpRecepient + 44) = iInterferenceFlag;
		*(float*)((byte*)udpRecepient + 64) = fSigNoiseDiff;
		return 0;
	}

	/// <summary>
	/// Copies at most 30 bytes of the name and writes the terminator at offset num. A 35-character
	/// name is cut to 30 bytes with the zero at offset 30, still short of the int at offset 32. The
	/// remaining arguments go to fixed offsets in the IDInfo layout.
	/// </summary>
	public int InitIDInfo(IDInfo* udpRecepient, sbyte* cpName, long llBW, long llCenterFreq, int iLowSNRFlag, float fSigNoiseDiff, int iInterferenceFlag, int iCarrierCnt, float fChannelPwr)
	{
		int num = 0;
		while (num < 30)
		{
			sbyte b = *(sbyte*)((byte*)cpName + num);
			if (b == 0)
			{
				break;
			}
			*(sbyte*)((byte*)udpRecepient + num) = b;
			num++;
		}
		*(sbyte*)((byte*)udpRecepient + num) = 0;
		*(long*)((byte*)udpRecepient + 48) = llBW;
		*(long*)((byte*)udpRecepient + 56) = llCenterFreq;
		*(int*)((byte*)udpRecepient + 32) = iLowSNRFlag;
		*(int*)((byte*)udpRecepient + 44) = iInterferenceFlag;
		*(float*)((byte*)udpRecepient + 64) = fSigNoiseDiff;
		*(int*)((byte*)udpRecepient + 40) = iCarrierCnt;
		*(float*)((byte*)udpRecepient + 68) = fChannelPwr;
		return 0;
	}

	public void InitIDInfoList(IDInfoList* udpObj)
	{
		*(int*)((byte*)udpObj + 0) = 0;
		*(int*)((byte*)udpObj + 4) = 0;
	}

	public int AppendIDInfoNodeToList_old(IDInfoList* udpList, sbyte* cpName, long llBW, long llCenterFreq, int iLowSNRFlag, float fSigNoiseDiff, int iInterferenceFlag)
	{
		return 0;
	}

	public int AppendIDInfoNodeToList(IDInfoList* udpList, sbyte* cpName, long llBW, long llCenterFreq, int iLowSNRFlag, float fSigNoiseDiff, int iInterferenceFlag, int iCarrierCnt, float fChannelPwr)
	{
		// Allocates a zeroed 80-byte node holding the IDInfo fields plus a next pointer at offset
		// 72; returns 1 if allocation fails.
		IDInfoNode* node = (IDInfoNode*)CRuntime.calloc(1u, 80u);
		if (node == null)
		{
			return 1;
		}
		int num = 0;
		sbyte* nameCursor = cpName;
		// Each byte is copied before it is tested, so the terminator is copied too. The loop also
		// ends once 30 bytes are copied, and the line after it writes the zero at that position.
		while ((*(sbyte*)((byte*)node + num) = *(sbyte*)((byte*)nameCursor + 0)) != 0 && ++num < 30)
		{
			nameCursor = (sbyte*)((byte*)nameCursor + 1);
		}
		*(sbyte*)((byte*)node + num) = 0;
		*(long*)((byte*)node + 48) = llBW;
		*(long*)((byte*)node + 56) = llCenterFreq;
		*(int*)((byte*)node + 32) = iLowSNRFlag;
		*(int*)((byte*)node + 44) = iInterferenceFlag;
		*(float*)((byte*)node + 64) = fSigNoiseDiff;
		*(int*)((byte*)node + 40) = iCarrierCnt;
		*(float*)((byte*)node + 68) = fChannelPwr;
		*(int*)((byte*)node + 72) = 0;
		// Same tail append as in AppendSubGrpList, using the next pointer at offset 72.
		if (*(int*)((byte*)udpList + 4) == 0)
		{
			*(int*)((byte*)udpList + 0) = (int)node;
		}
		else
		{
			for (IDInfoNode* i = (IDInfoNode*)(*(int*)((byte*)udpList + 0)); i != null; i = (IDInfoNode*)(*(int*)((byte*)i + 72)))
			{
				if (*(int*)((byte*)i + 72) == 0)
				{
					*(int*)((byte*)i + 72) = (int)node;
					break;
				}
			}
		}
		*(int*)((byte*)udpList + 4) = *(int*)((byte*)udpList + 4) + 1;
		return 0;
	}

	/// <summary>
	/// Six-point moving average over SigArry: output j is the mean of samples j..j+5, computed in
	/// place, so ArryLen drops by 5 (551 becomes 546). SigArry must hold at least six entries.
	/// </summary>
	public void RunAvgFilter6()
	{
		// Saved before slot 0 is overwritten, since the sliding step needs the original leaving
		// sample.
		float leavingSample = SigArry[0];
		double num2 = SigArry[1] + (double)SigArry[0];
		double num3 = SigArry[2] + num2;
		double num4 = SigArry[3] + num3;
		double num5 = SigArry[4] + num4;
		float num6 = (float)((num5 + (double)SigArry[5]) / 6.0);
		SigArry[0] = num6;
		// With exactly six entries, only the first mean is produced.
		if (6 < ArryLen)
		{
			int slot = 1;
			do
			{
				// Sliding window of 6: new mean = previous mean + (entering sample - leaving
				// sample)/6. leavingSample holds the leaving sample's original value, saved before its slot
				// is overwritten.
				double num8 = ((double)SigArry[slot + 5] - (double)leavingSample) * 0.1666666716337204;
				float num9 = (float)((double)SigArry[slot - 1] + num8);
				leavingSample = SigArry[slot];
				SigArry[slot] = num9;
				slot++;
			}
			while (slot + 5 < ArryLen);
		}
		int i;
		// Shifts frequencies left by 5 so FreqInHz[j] becomes the frequency of sample j+5, the
		// last one in window j.
		for (i = 5; i < ArryLen; i++)
		{
			FreqInHz[i - 5] = FreqInHz[i];
		}
		ArryLen -= 5;
	}

	/// <summary>
	/// General form of RunAvgFilter6, with the window size N clamped to 1..250. ArryLen becomes
	/// ArryLen - N + 1, so N = 1 leaves the data unchanged, and N = 10 on 551 entries gives 542
	/// means.
	/// </summary>
	public void RunAvgFilter(int NumberAverages)
	{
		NumberAverages = ((NumberAverages < 1) ? 1 : ((NumberAverages > 250) ? 250 : NumberAverages));
		float averageCount = NumberAverages;
		// The original first sample, kept before SigArry[0] is overwritten by the sum below.
		float leavingSample = SigArry[0];
		for (int i = 1; i < NumberAverages; i++)
		{
			SigArry[0] = (float)((double)SigArry[0] + (double)SigArry[i]);
		}
		SigArry[0] = (float)((double)SigArry[0] / (double)averageCount);
		if (NumberAverages < ArryLen)
		{
			int windowOffset = NumberAverages - 1;
			int slot = 1;
			do
			{
				// Sliding step: previous mean plus (entering sample - leaving sample) / N, where
				// the entering sample is at slot + N - 1.
				double num7 = ((double)SigArry[slot + windowOffset] - (double)leavingSample) * (double)(1f / averageCount);
				float num8 = (float)((double)SigArry[slot - 1] + num7);
				leavingSample = SigArry[slot];
				SigArry[slot] = num8;
				slot++;
			}
			while (slot + windowOffset < ArryLen);
		}
		// Moves FreqInHz[N-1..ArryLen-1] down to start at index 0, pairing each mean with its
		// window's last frequency; num10 starts at 0.
		int num9 = NumberAverages - 1;
		if (num9 < ArryLen)
		{
			int num10 = num9 - NumberAverages + 1;
			do
			{
				FreqInHz[num10] = FreqInHz[num9];
				num9++;
				num10++;
			}
			while (num9 < ArryLen);
		}
		ArryLen = 1 - NumberAverages + ArryLen;
	}

	/// <summary>
	/// Mean of iArrySize floats read from native memory; an iArrySize of 0 gives 0/0, which is NaN.
	/// </summary>
	public float CalcMean(float* fpSigInDBm, int iArrySize)
	{
		float sum = 0f;
		for (int i = 0; i < iArrySize; i++)
		{
			sum = (float)((double)(*(float*)((byte*)fpSigInDBm + (long)i * 4L)) + (double)sum);
		}
		return (float)((double)sum / (double)(float)iArrySize);
	}

	public int NeighboringDecider(int iIdx1, int Idx2, int* ipNoise, int iNoiseArryLen)
	{
		// ipNoise must be sorted ascending; the inner scan stops at the first entry above idx.
		// Returns 1 if any index in iIdx1..Idx2 is listed.
		for (int idx = iIdx1; idx <= Idx2; idx++)
		{
			for (int num2 = 0; num2 < iNoiseArryLen; num2++)
			{
				int noiseIdx = *(int*)((byte*)ipNoise + (long)num2 * 4L);
				if (idx == noiseIdx)
				{
					return 1;
				}
				if (idx < noiseIdx)
				{
					break;
				}
			}
		}
		return 0;
	}

	public int SignalClassifier_old(float* fpBW, float* fpCenterFreq, int* ipLowSNRFlag, float* fpSigNoiseDiff, int iArryLen, IDInfoList* udpIDInfo)
	{
		return 0;
	}

	public long AbsLongLong(long llNum)
	{
		return (llNum >= 0L) ? llNum : (-llNum);
	}

	/// <summary>
	/// Comparator on the float at offset 64 of each item. The difference is truncated toward zero,
	/// so 5.9 against 5.2 gives 0 and counts as equal, while 7.5 against 2.0 gives 5.
	/// </summary>
	public int IDInfoListCmp(void* i1, void* i2)
	{
		return (int)((double)(*(float*)((byte*)i1 + 64)) - (double)(*(float*)((byte*)i2 + 64)));
	}

	/// <summary>
	/// Sums band power over the bins covering fCenterFreq ± fBandWidth/2 and stores the result in
	/// dBm. Each edge maps to a bin as SpectrumLen times its fraction of the span
	/// FreqInHz[0]..FreqInHz[SpectrumLen-1]. For example, an edge at the span's midpoint gives bin
	/// (int)(551 × 0.5) = 275.
	/// </summary>
	public void CalcChannelPwr(float fCenterFreq, float fBandWidth, float* fpChannelPwr)
	{
		float freqSpan = (float)((double)FreqInHz[SpectrumLen - 1] - (double)FreqInHz[0]);
		double num4 = (double)fBandWidth * 0.5;
		float lowFreq = (float)((double)fCenterFreq - num4);
		float highFreq = (float)((double)fCenterFreq + num4);
		double num7 = ((double)lowFreq - (double)FreqInHz[0]) / freqSpan;
		int lowBin = (int)((float)SpectrumLen * num7);
		// Only lowBin is clamped at 0. For a band wholly below the span, highBin stays negative
		// and the loop adds nothing.
		lowBin = ((lowBin >= 0) ? lowBin : 0);
		double num9 = ((double)highFreq - (double)FreqInHz[0]) / freqSpan;
		int highBin = (int)((float)SpectrumLen * num9);
		if (lowBin >= SpectrumLen)
		{
			lowBin = SpectrumLen - 1;
		}
		if (highBin >= SpectrumLen)
		{
			highBin = SpectrumLen - 1;
		}
		float sumWatts = 0f;
		for (int i = lowBin; i <= highBin; i++)
		{
			float binDBm = SigArry[i];
			// Levels are summed as linear power (dBm converted to watts), because dB values cannot
			// be added directly.
			sumWatts = (float)((double)(float)((double)(float)Math.Pow(10.0, (double)binDBm / 10.0) * 0.001) + (double)sumWatts);
		}
		float totalWatts = sumWatts;
		// A zero total is replaced by 1e-9 W before the log, so an empty band reports -60 dBm
		// instead of negative infinity.
		if (sumWatts == 0f)
		{
			totalWatts = 1E-09f;
		}
		*fpChannelPwr = (float)(Math.Log10((double)totalWatts) * 10.0 + 30.0);
	}

	/// <summary>
	/// For example, 30 dBm gives 10^3 × 0.001 = 1 W.
	/// </summary>
	public float DBmToWatt(float fDBmPower)
	{
		return (float)((double)(float)Math.Pow(10.0, (double)fDBmPower / 10.0) * 0.001);
	}

	public float WattToDBm(float fWattPower)
	{
		// Zero becomes 1e-9 W, so WattToDBm(0) returns -60 dBm.
		if (fWattPower == 0f)
		{
			fWattPower = 1E-09f;
		}
		return (float)(Math.Log10((double)fWattPower) * 10.0 + 30.0);
	}

	/// <summary>
	/// Passes each node whose float at offset 64 is below 10 to DeleteIDInfoNodeFromList. The count
	/// is read once and next is saved before any deletion, so removing the current node does not
	/// break the walk.
	/// </summary>
	public void RemoveLowSNR(IDInfoList* udpIDInfo)
	{
		int remaining = *(int*)((byte*)udpIDInfo + 4);
		for (IDInfoNode* next = (IDInfoNode*)(*(int*)((byte*)udpIDInfo + 0)); remaining > 0; remaining--)
		{
			IDInfoNode* node = next;
			next = (IDInfoNode*)(*(int*)((byte*)node + 72));
			if (*(float*)((byte*)node + 64) < 10f)
			{
				DeleteIDInfoNodeFromList(udpIDInfo, node);
			}
		}
	}
}

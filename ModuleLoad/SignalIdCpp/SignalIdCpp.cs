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
	private static List<float> SigArry;

	private static List<float> FreqInHz;

	private int iWorkIdx;

	private int ArryLen;

	private static int DefaultArryLen;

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

	public void CleanSubGrp(a1* udpCleanee)
	{
		Module1.a((void*)(*(int*)udpCleanee));
		Module1.a((void*)(*(int*)((nint)udpCleanee + 4)));
	}

	public void InitSubGrpList(a2* udpObj)
	{
		*(int*)((byte*)udpObj + 0) = 0;
		*(int*)((byte*)udpObj + 4) = 0;
	}

	public int AppendSubGrpList(a2* udpList, float* fpSigInDBm, int* ipOriginalIdx, int iArrySize)
	{
		// A zeroed 16-byte node with next at offset 12; returns 1 on allocation failure without
		// touching the list.
		b2* i = (b2*)Module1.a(1u, 16u);
		if (i == null)
		{
			return 1;
		}
		InitSubGrp((a1*)i, fpSigInDBm, ipOriginalIdx, iArrySize);
		*(int*)((byte*)i + 12) = 0;
		// An empty list takes the node as head; otherwise the tail is found by walking next links,
		// so appending costs O(n).
		if (*(int*)((byte*)udpList + 4) == 0)
		{
			*(int*)((byte*)udpList + 0) = (int)i;
		}
		else
		{
			for (b2* j = (b2*)(*(int*)((byte*)udpList + 0)); j != null; j = (b2*)(*(int*)((byte*)j + 12)))
			{
				if (*(int*)((byte*)j + 12) == 0)
				{
					*(int*)((byte*)j + 12) = (int)i;
					break;
				}
			}
		}
		*(int*)((byte*)udpList + 4) = *(int*)((byte*)udpList + 4) + 1;
		return 0;
	}

	public int CleanSubGrpList(a2* udpList)
	{
		b2* i = (b2*)(*(int*)((byte*)udpList + 0));
		while (i != null)
		{
			// The next link is read before the node is freed so the walk never reads freed memory.
			b2* j = i;
			i = (b2*)(*(int*)((byte*)i + 12));
			Module1.a(j);
		}
		*(int*)((byte*)udpList + 0) = 0;
		*(int*)((byte*)udpList + 4) = 0;
		return 0;
	}

	public int InitIDInfo_old(a3* udpRecepient, sbyte* cpName, long llBW, long llCenterFreq, int iLowSNRFlag, float fSigNoiseDiff, int iInterferenceFlag)
	{
		int num = 0;
		// Name is truncated to 30 characters and always terminated.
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

	public int InitIDInfo(a3* udpRecepient, sbyte* cpName, long llBW, long llCenterFreq, int iLowSNRFlag, float fSigNoiseDiff, int iInterferenceFlag, int iCarrierCnt, float fChannelPwr)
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

	public void InitIDInfoList(a5* udpObj)
	{
		*(int*)((byte*)udpObj + 0) = 0;
		*(int*)((byte*)udpObj + 4) = 0;
	}

	public int AppendIDInfoNodeToList_old(a5* udpList, sbyte* cpName, long llBW, long llCenterFreq, int iLowSNRFlag, float fSigNoiseDiff, int iInterferenceFlag)
	{
		return 0;
	}

	public int AppendIDInfoNodeToList(a5* udpList, sbyte* cpName, long llBW, long llCenterFreq, int iLowSNRFlag, float fSigNoiseDiff, int iInterferenceFlag, int iCarrierCnt, float fChannelPwr)
	{
		// An 80-byte zeroed node; returns 1 without changing the list if allocation fails.
		a4* ptr = (a4*)Module1.a(1u, 80u);
		if (ptr == null)
		{
			return 1;
		}
		int num = 0;
		sbyte* ptr2 = cpName;
		// Copies at most 30 characters; the terminator goes at offset num, so the name field needs
		// 31 bytes.
		while ((*(sbyte*)((byte*)ptr + num) = *(sbyte*)((byte*)ptr2 + 0)) != 0 && ++num < 30)
		{
			ptr2 = (sbyte*)((byte*)ptr2 + 1);
		}
		*(sbyte*)((byte*)ptr + num) = 0;
		*(long*)((byte*)ptr + 48) = llBW;
		*(long*)((byte*)ptr + 56) = llCenterFreq;
		*(int*)((byte*)ptr + 32) = iLowSNRFlag;
		*(int*)((byte*)ptr + 44) = iInterferenceFlag;
		*(float*)((byte*)ptr + 64) = fSigNoiseDiff;
		*(int*)((byte*)ptr + 40) = iCarrierCnt;
		*(float*)((byte*)ptr + 68) = fChannelPwr;
		*(int*)((byte*)ptr + 72) = 0;
		if (*(int*)((byte*)udpList + 4) == 0)
		{
			*(int*)((byte*)udpList + 0) = (int)ptr;
		}
		else
		{
			for (a4* i = (a4*)(*(int*)((byte*)udpList + 0)); i != null; i = (a4*)(*(int*)((byte*)i + 72)))
			{
				if (*(int*)((byte*)i + 72) == 0)
				{
					*(int*)((byte*)i + 72) = (int)ptr;
					break;
				}
			}
		}
		*(int*)((byte*)udpList + 4) = *(int*)((byte*)udpList + 4) + 1;
		return 0;
	}

	public void RunAvgFilter6()
	{
		float num = SigArry[0];
		double num2 = SigArry[1] + (double)SigArry[0];
		double num3 = SigArry[2] + num2;
		double num4 = SigArry[3] + num3;
		double num5 = SigArry[4] + num4;
		float num6 = (float)((num5 + (double)SigArry[5]) / 6.0);
		// Slot 0 gets the mean of samples 0..5; each later slot k gets the mean of k..k+5,
		// computed in place.
		SigArry[0] = num6;
		if (6 < ArryLen)
		{
			int num7 = 1;
			do
			{
				// Sliding window of 6: new mean = previous mean + (entering sample - leaving
				// sample)/6. num holds the leaving sample's original value, saved before its slot
				// is overwritten.
				double num8 = ((double)SigArry[num7 + 5] - (double)num) * 0.1666666716337204;
				float num9 = (float)((double)SigArry[num7 - 1] + num8);
				num = SigArry[num7];
				SigArry[num7] = num9;
				num7++;
			}
			while (num7 + 5 < ArryLen);
		}
		int i;
		// Frequencies shift left by 5 so each smoothed value keeps a frequency from its window's
		// last sample, e.g. slot 0 pairs with the old frequency at index 5.
		for (i = 5; i < ArryLen; i++)
		{
			FreqInHz[i - 5] = FreqInHz[i];
		}
		// Six-sample windows leave ArryLen - 5 valid outputs; ArryLen must be at least 6 on entry
		// or SigArry[5] throws.
		ArryLen -= 5;
	}

	public void RunAvgFilter(int NumberAverages)
	{
		// Clamped to 1..250; with 1 the loop is skipped and the data passes through unchanged
		// apart from float rounding.
		NumberAverages = ((NumberAverages < 1) ? 1 : ((NumberAverages > 250) ? 250 : NumberAverages));
		float num = NumberAverages;
		// Original value of sample 0, kept because slot 0 is overwritten with the window sum
		// before the running update needs it.
		float num2 = SigArry[0];
		for (int i = 1; i < NumberAverages; i++)
		{
			double num3 = (double)SigArry[0] + (double)SigArry[i];
			SigArry[0] = (float)num3;
		}
		double num4 = (float)((double)SigArry[0] / (double)num);
		SigArry[0] = (float)num4;
		if (NumberAverages < ArryLen)
		{
			int num5 = NumberAverages - 1;
			int num6 = 1;
			do
			{
				// Same running update as RunAvgFilter6 with window N: mean(k) = mean(k-1) +
				// (x[k+N-1] - x[k-1])/N.
				double num7 = ((double)SigArry[num6 + num5] - (double)num2) * (double)(1f / num);
				float num8 = (float)((double)SigArry[num6 - 1] + num7);
				num2 = SigArry[num6];
				SigArry[num6] = num8;
				num6++;
			}
			while (num6 + num5 < ArryLen);
		}
		int num9 = NumberAverages - 1;
		if (num9 < ArryLen)
		{
			// Always 0, so frequency index N-1 moves to 0, aligning frequencies with window ends.
			int num10 = num9 - NumberAverages + 1;
			do
			{
				FreqInHz[num10] = FreqInHz[num9];
				num9++;
				num10++;
			}
			while (num9 < ArryLen);
		}
		// N-wide windows give ArryLen - N + 1 outputs, e.g. 551 samples with N = 10 leave 542.
		ArryLen = 1 - NumberAverages + ArryLen;
	}

	public float CalcMean(float* fpSigInDBm, int iArrySize)
	{
		float num = 0f;
		for (int i = 0; i < iArrySize; i++)
		{
			num = (float)((double)(*(float*)((byte*)fpSigInDBm + (long)i * 4L)) + (double)num);
		}
		// Empty input divides 0 by 0 and returns NaN.
		return (float)((double)num / (double)(float)iArrySize);
	}

	public int NeighboringDecider(int iIdx1, int Idx2, int* ipNoise, int iNoiseArryLen)
	{
		// ipNoise must be sorted ascending; the inner scan stops at the first entry above num.
		// Returns 1 if any index in iIdx1..Idx2 is listed.
		for (int num = iIdx1; num <= Idx2; num++)
		{
			for (int num2 = 0; num2 < iNoiseArryLen; num2++)
			{
				int num3 = *(int*)((byte*)ipNoise + (long)num2 * 4L);
				if (num == num3)
				{
					return 1;
				}
				if (num < num3)
				{
					break;
				}
			}
		}
		return 0;
	}

	public int SignalClassifier_old(float* fpBW, float* fpCenterFreq, int* ipLowSNRFlag, float* fpSigNoiseDiff, int iArryLen, a5* udpIDInfo)
	{
		return 0;
	}

	public long AbsLongLong(long llNum)
	{
		return (llNum >= 0L) ? llNum : (-llNum);
	}

	public int IDInfoListCmp(void* i1, void* i2)
	{
		// The SNR difference is truncated toward zero, so entries differing by less than 1 dB
		// compare equal.
		return (int)((double)(*(float*)((byte*)i1 + 64)) - (double)(*(float*)((byte*)i2 + 64)));
	}

	public void CalcChannelPwr(float fCenterFreq, float fBandWidth, float* fpChannelPwr)
	{
		// Uses SpectrumLen, not ArryLen, so after filtering the span comes from FreqInHz entries
		// that may no longer be shifted.
		int num = SpectrumLen - 1;
		double num2 = FreqInHz[num];
		float num3 = (float)(num2 - (double)FreqInHz[0]);
		double num4 = (double)fBandWidth * 0.5;
		float num5 = (float)((double)fCenterFreq - num4);
		float num6 = (float)((double)fCenterFreq + num4);
		double num7 = ((double)num5 - (double)FreqInHz[0]) / num3;
		// Linear bin estimate: with 551 bins over 0-551 Hz, a band 100-200 Hz gives bins 100..200.
		int num8 = (int)((float)SpectrumLen * num7);
		num8 = ((num8 >= 0) ? num8 : 0);
		double num9 = ((double)num6 - (double)FreqInHz[0]) / num3;
		int num10 = (int)((float)SpectrumLen * num9);
		// Both ends are capped at the last bin; only the lower end is floored at 0, so a band
		// entirely below the spectrum gives a negative upper bin and an empty sum.
		if (num8 >= SpectrumLen)
		{
			num8 = SpectrumLen - 1;
		}
		if (num10 >= SpectrumLen)
		{
			num10 = SpectrumLen - 1;
		}
		float num11 = 0f;
		for (int i = num8; i <= num10; i++)
		{
			float num12 = SigArry[i];
			// Each bin is converted from dBm to watts and the powers are added; dB values cannot
			// be summed directly.
			num11 = (float)((double)(float)((double)(float)Math.Pow(10.0, (double)num12 / 10.0) * 0.001) + (double)num11);
		}
		float num13 = num11;
		// An empty or all-underflow sum is replaced by 1e-9 W (-60 dBm) so Log10 never sees 0.
		if (num11 == 0f)
		{
			num13 = 1E-09f;
		}
		*fpChannelPwr = (float)(Math.Log10((double)num13) * 10.0 + 30.0);
	}

	public float DBmToWatt(float fDBmPower)
	{
		return (float)((double)(float)Math.Pow(10.0, (double)fDBmPower / 10.0) * 0.001);
	}

	public float WattToDBm(float fWattPower)
	{
		if (fWattPower == 0f)
		{
			fWattPower = 1E-09f;
		}
		return (float)(Math.Log10((double)fWattPower) * 10.0 + 30.0);
	}

	public void RemoveLowSNR(a5* udpIDInfo)
	{
		int i = *(int*)((byte*)udpIDInfo + 4);
		// The count is read once and the next pointer is fetched before the node can be deleted,
		// so deletion never breaks the walk.
		for (a4* ptr = (a4*)(*(int*)((byte*)udpIDInfo + 0)); i > 0; i--)
		{
			a4* ptr2 = ptr;
			ptr = (a4*)(*(int*)((byte*)ptr2 + 72));
			// Entries with SNR difference below 10 dB are removed.
			if (*(float*)((byte*)ptr2 + 64) < 10f)
			{
				DeleteIDInfoNodeFromList(udpIDInfo, ptr2);
			}
		}
	}
}

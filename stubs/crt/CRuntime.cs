// Stand-in for the C runtime's calloc and free that SignalIdCpp calls. SignalIdCpp keeps
// pointers as 32-bit ints, so the memory handed out must lie below 2 GB: one anonymous mapping at a
// low hint address (it replaces no existing mapping), with a first-fit allocator over it.
using System;
using System.Runtime.InteropServices;

internal static unsafe class CRuntime
{
	private const long ArenaSize = 16 << 20;
	private const int Header = 16;          // block size (long) and free flag (int), 16-byte aligned
	private static byte* arena;
	private static readonly object sync = new object();

	[DllImport("libc", SetLastError = true)]
	private static extern IntPtr mmap(IntPtr addr, UIntPtr length, int prot, int flags, int fd, IntPtr offset);

	[DllImport("libc")]
	private static extern int munmap(IntPtr addr, UIntPtr length);

	private static byte* Arena()
	{
		if (arena != null) return arena;
		for (long hint = 0x10000000; hint + ArenaSize <= 0x80000000L; hint += 0x08000000)
		{
			// PROT_READ | PROT_WRITE, MAP_PRIVATE | MAP_ANONYMOUS; no MAP_FIXED, so nothing is replaced.
			IntPtr p = mmap(new IntPtr(hint), new UIntPtr((ulong)ArenaSize), 3, 0x22, -1, IntPtr.Zero);
			if (p == new IntPtr(-1)) continue;
			if ((long)p + ArenaSize <= 0x80000000L)
			{
				arena = (byte*)p;
				*(long*)arena = ArenaSize;
				*(int*)(arena + 8) = 1;
				return arena;
			}
			munmap(p, new UIntPtr((ulong)ArenaSize));
		}
		throw new OutOfMemoryException("no address space below 2 GB");
	}

	/// <summary>calloc: count * size zeroed bytes, or null.</summary>
	public static void* calloc(uint count, uint size)
	{
		long need = ((long)count * size + Header + 15) & ~15L;
		lock (sync)
		{
			byte* start = Arena();
			for (byte* b = start; b < start + ArenaSize; b += *(long*)b)
			{
				if (*(int*)(b + 8) == 0) continue;
				// Merge the free blocks that follow before measuring this one.
				for (byte* n = b + *(long*)b; n < start + ArenaSize && *(int*)(n + 8) == 1; n = b + *(long*)b)
					*(long*)b += *(long*)n;
				long have = *(long*)b;
				if (have < need) continue;
				if (have - need >= 2 * Header)
				{
					*(long*)(b + need) = have - need;
					*(int*)(b + need + 8) = 1;
					*(long*)b = need;
				}
				*(int*)(b + 8) = 0;
				for (byte* z = b + Header; z < b + *(long*)b; z++) *z = 0;
				return b + Header;
			}
		}
		return null;
	}

	/// <summary>free.</summary>
	public static void free(void* p)
	{
		if (p == null) return;
		lock (sync)
		{
			*(int*)((byte*)p - Header + 8) = 1;
		}
	}
}

using System;

namespace Evvelio.Util
{
    /// <summary>
    /// Fixed-size first-in first-out ring of items; the IMAP and POP connections read the socket
    /// into it and take bytes out one by one or in blocks.
    /// </summary>
    public class CircularBuffer<T>
    {
        private readonly T[] items;
        private int head;   // next item to get
        private int size;

        /// <param name="capacity">Number of items the ring holds.</param>
        /// <param name="allowOverflow">When true, putting into a full ring drops the oldest items;
        /// when false it throws.</param>
        public CircularBuffer(int capacity, bool allowOverflow)
        {
            if (capacity <= 0)
                throw new ArgumentOutOfRangeException("capacity");
            items = new T[capacity];
            AllowOverflow = allowOverflow;
        }

        public bool AllowOverflow { get; private set; }

        public int Capacity { get { return items.Length; } }

        public int Size { get { return size; } }

        public void Put(T item)
        {
            if (size == items.Length)
            {
                if (!AllowOverflow)
                    throw new InvalidOperationException("Buffer overflow.");
                head = (head + 1) % items.Length;
                size--;
            }
            items[(head + size) % items.Length] = item;
            size++;
        }

        public void Put(T[] source, int offset, int count)
        {
            for (int i = 0; i < count; i++)
                Put(source[offset + i]);
        }

        public T Get()
        {
            if (size == 0)
                throw new InvalidOperationException("Buffer is empty.");
            T item = items[head];
            items[head] = default(T);
            head = (head + 1) % items.Length;
            size--;
            return item;
        }

        /// <summary>Takes up to count items into destination; returns how many were taken.</summary>
        public int Get(T[] destination, int offset, int count)
        {
            int n = Math.Min(count, size);
            for (int i = 0; i < n; i++)
                destination[offset + i] = Get();
            return n;
        }
    }
}

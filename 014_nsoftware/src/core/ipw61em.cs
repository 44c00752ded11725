/*
 * Holds an RSS channel document in memory and converts it to and from XML text. Channel, image and
 * text-input fields sit in three section objects, items in a list, and namespace declarations in
 * two parallel prefix/URI lists with a separate default namespace. Every setter sets `dirty`, and
 * `ep` rebuilds the XML through `BuildXml` only when that flag is set. Loading goes from `y` or
 * `ac` through `LoadBytes`, `LoadText` and `ParseDocument`, which reset all state and then refill
 * the sections by walking the parser over the root's children. Parser and error callbacks are
 * passed on to `owner` when the host supplied one.
 */
using System;
using System.IO;
using nsoftware.core.j2cs;
namespace nsoftware.core
{
    internal class ipw61em : ipw61am
    {
        /// <summary>
        /// Channel-level properties, addressed by slot number in `xu`; slot 0 also supplies the
        /// attributes of the `&lt;channel&gt;` start tag in `BuildXml`.
        /// </summary>
        private ipw61a1 channel = new ipw61a1();
        private ipw61c image = new ipw61c();
        private ipw61bm textInput = new ipw61bm();
        /// <summary>
        /// Items as `ipw61d1` objects, stored 0-based but exposed 1-based by every public item
        /// accessor.
        /// </summary>
        private ipw61o items = new ipw61o();
        /// <summary>
        /// Parallel to `namespaceUris`: entry i of each list forms one declaration, and `c8`
        /// resizes both together so they keep the same length.
        /// </summary>
        private ipw61o namespacePrefixes = new ipw61o();
        private ipw61o namespaceUris = new ipw61o();
        /// <summary>
        /// Namespace declared with no prefix, exposed as namespace index 0 by `cx` and `ii` and
        /// kept outside the two lists.
        /// </summary>
        private ipw61s defaultNamespace = ipw61bp.d;
        private ipw61dr parser;
        private bool allowNonRss = true;
        /// <summary>
        /// Set by every mutator and cleared only after a successful rebuild or parse; while it is
        /// false, `ep` returns `xmlText` unchanged.
        /// </summary>
        private bool dirty = false;
        /// <summary>
        /// Index into `Versions` and `VersionCodes` (0 to 3); 0 leaves the version attribute off
        /// the `&lt;rss&gt;` tag.
        /// </summary>
        private int version = 0;
        private ipw61cj owner;
        /// <summary>
        /// ValueFormat setting, limited to 0 or 1 by `db` and passed to every section's `bg` during
        /// a rebuild.
        /// </summary>
        public int xl = 0;
        private static ipw61s[] Versions = new ipw61s[]{ipw61s.e(""), ipw61s.e("0.91"), ipw61s.e("0.92"), ipw61s.e("2.0")};
        /// <summary>
        /// Parallel to `Versions`: the code at the same index is what each section's `bg` receives,
        /// so index 3 pairs "2.0" with 20.
        /// </summary>
        private static int[] VersionCodes = new int[]{0, 91, 92, 20};
        private static byte[] Utf8Bom = {(byte)0xEF, (byte)0xBB, (byte)0xBF};
        /// <summary>
        /// Cached XML text: the raw input after a load, or the output of the last `BuildXml`.
        /// </summary>
        private ipw61s xmlText = ipw61bp.d;
        /// <summary>
        /// Builds the parser before calling `ew`, because `ew` resets parser options; any `ipw61bn`
        /// thrown during that first reset is ignored.
        /// </summary>
        public ipw61em(object host, object state) : base(host, state)
        {
            // Events are forwarded only when the host is an `ipw61cj`; with any other host,
            // `owner` stays null and the overrides at the end do nothing.
            if (host is ipw61cj)
            {
                owner = (ipw61cj)host;
            }

            this.q.ac(ipw61s.e("UTF-8"));
            dm(0);
            parser = new ipw61dr(this, state);
            try
            {
                ew();
            }
            catch (ipw61bn)
            {
            }

        }

        /// <summary>
        /// Rebuilds the XML only when something has changed. If `BuildXml` throws, the exception's
        /// `om` text becomes the returned value and `dirty` stays true, so the next call tries the
        /// rebuild again.
        /// </summary>
        public ipw61s ep()
        {
            if (dirty == true)
            {
                try
                {
                    BuildXml();
                    dirty = false;
                }
                catch (ipw61bn ex)
                {
                    xmlText = ex.om;
                }

            }

            return xmlText;
        }

        /// <summary>
        /// Accepts 0 to 3 because the value indexes the four-entry `Versions` table used by
        /// `BuildXml`.
        /// </summary>
        public void c9(int value)
        {
            if (value < 0 || value > 3)
            {
                throw new ipw61dq(230);
            }

            this.version = value;
            this.dirty = true;
        }

        public int en()
        {
            return this.version;
        }

        public int eh()
        {
            return namespacePrefixes.g();
        }

        /// <summary>
        /// Resizes the prefix and URI lists together, so a declaration never has a prefix without a
        /// URI slot.
        /// </summary>
        public void c8(int count)
        {
            if (count < 0)
            {
                throw new ipw61dq(231);
            }

            this.namespacePrefixes.c(count);
            this.namespaceUris.c(count);
            this.dirty = true;
        }

        /// <summary>
        /// Allows 1 to `eh()` only; index 0 means the default namespace and is handled by each
        /// caller before this check.
        /// </summary>
        private void CheckHeaderIndex(int index)
        {
            if (index < 1 || index > this.eh())
            {
                throw new ipw61dq(232);
            }

        }

        /// <summary>
        /// Index 0 always yields an empty prefix, because the default namespace has none. Index n
        /// reads list entry n-1, and a null entry is returned as an empty string.
        /// </summary>
        public ipw61s cz(int index)
        {
            Object prefix;
            if (index == 0)
            {
                return ipw61s.e("");
            }

            this.CheckHeaderIndex(index);
            prefix = this.namespacePrefixes.b(--index);
            return prefix != null ? (ipw61s)prefix : ipw61s.e("");
        }

        /// <summary>
        /// Writing index 0 is ignored, since the default namespace's prefix cannot be set.
        /// </summary>
        public void h9(int index, ipw61s value)
        {
            if (index == 0)
            {
                return;
            }

            this.CheckHeaderIndex(index);
            this.namespacePrefixes.j(value, --index);
            this.dirty = true;
        }

        public ipw61s cx(int index)
        {
            Object uri;
            if (index == 0)
            {
                return this.defaultNamespace;
            }

            this.CheckHeaderIndex(index);
            uri = this.namespaceUris.b(--index);
            return uri != null ? (ipw61s)uri : ipw61s.e("");
        }

        /// <summary>
        /// Index 0 replaces the default namespace; any other index must be in range and overwrites
        /// list entry index-1.
        /// </summary>
        public void ii(int index, ipw61s value)
        {
            if (index == 0)
            {
                this.defaultNamespace = value;
            }
            else
            {
                this.CheckHeaderIndex(index);
                this.namespaceUris.j(value, --index);
            }

            this.dirty = true;
        }

        public void ag(ipw61s value)
        {
            channel.xu[1].xr = value;
            dirty = true;
        }

        public ipw61s el()
        {
            return channel.xu[1].xr;
        }

        public void ap(ipw61s value)
        {
            channel.xu[2].xr = value;
            dirty = true;
        }

        public ipw61s eu()
        {
            return channel.xu[2].xr;
        }

        public void al(ipw61s value)
        {
            channel.xu[3].xr = value;
            dirty = true;
        }

        public ipw61s ea()
        {
            return channel.xu[3].xr;
        }

        public void aq(ipw61s value)
        {
            channel.xu[4].xr = value;
            dirty = true;
        }

        public ipw61s eg()
        {
            return channel.xu[4].xr;
        }

        public void ai(ipw61s value)
        {
            channel.xu[5].xr = value;
            dirty = true;
        }

        public ipw61s eo()
        {
            return channel.xu[5].xr;
        }

        public void z(ipw61s value)
        {
            channel.xu[6].xr = value;
            dirty = true;
        }

        public ipw61s ev()
        {
            return channel.xu[6].xr;
        }

        public void ad(ipw61s value)
        {
            channel.xu[7].xr = value;
            dirty = true;
        }

        public ipw61s ez()
        {
            return channel.xu[7].xr;
        }

        public void ah(ipw61s value)
        {
            channel.xu[0].xr = value;
            dirty = true;
        }

        public ipw61s eq()
        {
            return channel.xu[0].xr;
        }

        public void x(ipw61s value)
        {
            channel.xu[8].xr = value;
            dirty = true;
        }

        public ipw61s ek()
        {
            return channel.xu[8].xr;
        }

        public void v(ipw61s value)
        {
            channel.xu[9].xr = value;
            dirty = true;
        }

        public ipw61s ej()
        {
            return channel.xu[9].xr;
        }

        public void aj(ipw61s value)
        {
            channel.xu[16].xr = value;
            dirty = true;
        }

        public ipw61s ed()
        {
            return channel.xu[16].xr;
        }

        /// <summary>
        /// Stored as the `domain` attribute of slot 16, beside the element text set by `aj`.
        /// </summary>
        public void aa(ipw61s value)
        {
            channel.xu[16].h(ipw61s.e("domain"), value);
            dirty = true;
        }

        public ipw61s ec()
        {
            return channel.xu[16].b(ipw61s.e("domain"));
        }

        public void t(ipw61s value)
        {
            channel.xu[12].xr = value;
            dirty = true;
        }

        public ipw61s eb()
        {
            return channel.xu[12].xr;
        }

        public void an(ipw61s value)
        {
            image.xu[1].xr = value;
            dirty = true;
        }

        public ipw61s e0()
        {
            return image.xu[1].xr;
        }

        public void u(ipw61s value)
        {
            image.xu[2].xr = value;
            dirty = true;
        }

        public ipw61s ef()
        {
            return image.xu[2].xr;
        }

        public void ab(ipw61s value)
        {
            image.xu[3].xr = value;
            dirty = true;
        }

        public ipw61s ex()
        {
            return image.xu[3].xr;
        }

        public void w(ipw61s value)
        {
            textInput.xu[1].xr = value;
            dirty = true;
        }

        public ipw61s es()
        {
            return textInput.xu[1].xr;
        }

        public void am(ipw61s value)
        {
            textInput.xu[2].xr = value;
            dirty = true;
        }

        public ipw61s et()
        {
            return textInput.xu[2].xr;
        }

        public void ar(ipw61s value)
        {
            textInput.xu[3].xr = value;
            dirty = true;
        }

        public ipw61s em()
        {
            return textInput.xu[3].xr;
        }

        public void r(ipw61s value)
        {
            textInput.xu[4].xr = value;
            dirty = true;
        }

        public ipw61s ey()
        {
            return textInput.xu[4].xr;
        }

        public void cv(int count)
        {
            if (count < 0)
            {
                throw new ipw61dq(231);
            }

            if (this.items.g() < count)
            {
                while (this.items.g() < count)
                {
                    this.@as(ipw61s.e(""));
                }
            }
            else
            {
                this.items.c(count);
            }

            this.dirty = true;
        }

        public int ee()
        {
            return this.items.g();
        }

        private void CheckItemIndex(int index)
        {
            if (index < 1 || index > this.ee())
            {
                throw new ipw61dq(232);
            }

        }

        /// <summary>
        /// Returns the item's `a` member rather than one of its `xu` slots; the `ItemXML` option in
        /// `c9(ipw61en)` reads it through this method.
        /// </summary>
        public ipw61s c5(int index)
        {
            this.CheckItemIndex(index);
            return ((ipw61d1)this.items.b(--index)).a;
        }

        public void ij(int index, ipw61s value)
        {
            this.CheckItemIndex(index);
            ((ipw61d1)this.items.b(--index)).xu[1].xr = value;
            this.dirty = true;
        }

        public ipw61s dc(int index)
        {
            this.CheckItemIndex(index);
            return ((ipw61d1)this.items.b(--index)).xu[1].xr;
        }

        public void ib(int index, ipw61s value)
        {
            this.CheckItemIndex(index);
            ((ipw61d1)this.items.b(--index)).xu[2].xr = value;
            this.dirty = true;
        }

        public ipw61s c3(int index)
        {
            this.CheckItemIndex(index);
            return ((ipw61d1)this.items.b(--index)).xu[2].xr;
        }

        public void ik(int index, ipw61s value)
        {
            this.CheckItemIndex(index);
            ((ipw61d1)this.items.b(--index)).xu[3].xr = value;
            this.dirty = true;
        }

        public ipw61s c6(int index)
        {
            this.CheckItemIndex(index);
            return ((ipw61d1)this.items.b(--index)).xu[3].xr;
        }

        public void ih(int index, ipw61s value)
        {
            this.CheckItemIndex(index);
            ((ipw61d1)this.items.b(--index)).xu[4].xr = value;
            this.dirty = true;
        }

        public ipw61s c1(int index)
        {
            this.CheckItemIndex(index);
            return ((ipw61d1)this.items.b(--index)).xu[4].xr;
        }

        public void ic(int index, ipw61s value)
        {
            this.CheckItemIndex(index);
            ((ipw61d1)this.items.b(--index)).xu[5].xr = value;
            this.dirty = true;
        }

        public ipw61s dd(int index)
        {
            this.CheckItemIndex(index);
            return ((ipw61d1)this.items.b(--index)).xu[5].xr;
        }

        public void ia(int index, ipw61s value)
        {
            this.CheckItemIndex(index);
            ((ipw61d1)this.items.b(--index)).xu[6].xr = value;
            this.dirty = true;
        }

        public ipw61s da(int index)
        {
            this.CheckItemIndex(index);
            return ((ipw61d1)this.items.b(--index)).xu[6].xr;
        }

        public void ie(int index, ipw61s value)
        {
            this.CheckItemIndex(index);
            ((ipw61d1)this.items.b(--index)).xu[7].xr = value;
            this.dirty = true;
        }

        public ipw61s cw(int index)
        {
            this.CheckItemIndex(index);
            return ((ipw61d1)this.items.b(--index)).xu[7].xr;
        }

        /// <summary>
        /// Stores the `url` attribute on item slot 7, whose element text is set by `ie`.
        /// </summary>
        public void @if(int index, ipw61s value)
        {
            this.CheckItemIndex(index);
            ((ipw61d1)this.items.b(--index)).xu[7].h(ipw61s.e("url"), value);
            this.dirty = true;
        }

        public ipw61s cy(int index)
        {
            this.CheckItemIndex(index);
            return ((ipw61d1)this.items.b(--index)).xu[7].b(ipw61s.e("url"));
        }

        public void h8(int index, ipw61s value)
        {
            this.CheckItemIndex(index);
            ((ipw61d1)this.items.b(--index)).xu[8].xr = value;
            this.dirty = true;
        }

        public ipw61s c0(int index)
        {
            this.CheckItemIndex(index);
            return ((ipw61d1)this.items.b(--index)).xu[8].xr;
        }

        /// <summary>
        /// Stores the `domain` attribute on item slot 8, whose element text is set by `h8`.
        /// </summary>
        public void ig(int index, ipw61s value)
        {
            this.CheckItemIndex(index);
            ((ipw61d1)this.items.b(--index)).xu[8].h(ipw61s.e("domain"), value);
            this.dirty = true;
        }

        public ipw61s c7(int index)
        {
            this.CheckItemIndex(index);
            return ((ipw61d1)this.items.b(--index)).xu[8].b(ipw61s.e("domain"));
        }

        public void id(int index, ipw61s value)
        {
            this.CheckItemIndex(index);
            ((ipw61d1)this.items.b(--index)).xu[9].xr = value;
            this.dirty = true;
        }

        public ipw61s c4(int index)
        {
            this.CheckItemIndex(index);
            return ((ipw61d1)this.items.b(--index)).xu[9].xr;
        }

        /// <summary>
        /// Unlike the other setters, this one leaves `dirty` alone, so a changed format shows in
        /// `ep` only after some other change triggers a rebuild.
        /// </summary>
        public void db(int value)
        {
            if (value == 0 || value == 1)
            {
                this.xl = value;
            }
            else
            {
                throw new ipw61dq(233, ipw61s.e("Invalid value for ValueFormat."));
            }

        }

        public int er()
        {
            return this.xl;
        }

        /// <summary>
        /// Handles named configuration options. When `option.b()` is true the current value is
        /// returned as text; otherwise the option's value is applied and an empty string is
        /// returned. `ItemXML` always reads, using `option.h()` as a 1-based item index, and any
        /// unrecognised name goes to the base class.
        /// </summary>
        protected internal override ipw61s c9(ipw61en option)
        {
            if (option.a(ipw61s.e("AllowNonRSS")))
            {
                if (option.b())
                {
                    return ipw61s.e(ipw61s.c(ipw61bp.d) + this.allowNonRss);
                }

                this.allowNonRss = option.e();
            }
            else if (option.a(ipw61s.e("ChannelGenerator")))
            {
                if (option.b())
                {
                    return ipw61s.l(ipw61bp.d, this.eb());
                }

                this.t(option.d());
            }
            else if (option.a(ipw61s.e("ValueFormat")))
            {
                if (option.b())
                {
                    return ipw61s.e(ipw61s.c(ipw61bp.d) + this.er());
                }

                this.db(option.c());
            }
            else if (option.a(ipw61s.e("OtherHeaders")))
            {
                if (option.b())
                {
                    return this.e1();
                }

                this.af(option.d());
            }
            else if (option.a(ipw61s.e("ItemXML")))
            {
                return this.c5(option.h());
            }
            else
            {
                return base.c9(option);
            }

            return ipw61bp.d;
        }

        /// <summary>
        /// Splits a property path into section, property name and attribute name. With no slash, or
        /// a slash at the very start, the section defaults to `channel`. For example,
        /// "item[1]/enclosure@url" gives "item[1]", "enclosure" and "url", while "title" gives
        /// "channel", "title" and an empty attribute.
        /// </summary>
        private ipw61s[] SplitPropertyPath(ipw61s path)
        {
            var parts = new ipw61s[3];
            int slash = path.j("/");
            if (slash <= 0)
            {
                parts[0] = ipw61s.e("channel");
            }
            else if (slash > 0)
            {
                parts[0] = ipw61s.e(path.d(0, slash));
            }

            // Looks for `@` only after the slash, so an `@` inside the section part is not treated
            // as an attribute separator.
            int at = path.n("@", slash + 1);
            if (at < 0)
            {
                parts[1] = ipw61s.e(path.o(slash + 1));
                parts[2] = ipw61s.e("");
            }
            else
            {
                parts[1] = ipw61s.e(path.d(slash + 1, at));
                parts[2] = ipw61s.e(path.o(at + 1));
            }

            return parts;
        }

        /// <summary>
        /// Reads a property by path. An empty attribute part returns the element text; otherwise
        /// the named attribute is returned. A missing property, or any exception while reading the
        /// attribute, becomes error 233 naming the whole path.
        /// </summary>
        public ipw61s ak(ipw61s name)
        {
            ipw61s[] parts = SplitPropertyPath(name);
            var property = FindSection(parts[0]).a(parts[1]);
            if (property == null)
            {
                throw new ipw61dq(233, ipw61s.l(ipw61s.l(ipw61s.e("Invalid property name ("), name), ipw61s.e(").")));
            }

            try
            {
                return parts[2].s() == 0 ? property.xr : property.b(parts[2]);
            }
            catch (Exception)
            {
                throw new ipw61dq(233, ipw61s.l(ipw61s.l(ipw61s.e("Invalid property name ("), name), ipw61s.e(").")));
            }
        }

        /// <summary>
        /// Unlike `ak`, creates the property when it is missing and appends it to the section's
        /// `xv` list, so writing to an unknown path adds a new element instead of failing; the
        /// section name must still resolve in `FindSection`.
        /// </summary>
        public void ho(ipw61s name, ipw61s value)
        {
            ipw61s[] parts = SplitPropertyPath(name);
            ipw61h section = FindSection(parts[0]);
            var property = section.a(parts[1]);
            if (property == null)
            {
                property = new ipw61dj(parts[1], 0, 0);
                section.xv.q(property);
            }

            if (parts[2].s() == 0)
            {
                property.xr = value;
            }
            else
            {
                property.h(parts[2], value);
            }

            dirty = true;
        }

        /// <summary>
        /// Passes the value to the base class through `bf`, then parses whatever `fq` returns as
        /// document bytes.
        /// </summary>
        public void ac(ipw61s value)
        {
            bf(value);
            this.LoadBytes(this.fq());
        }

        /// <summary>
        /// Compares the leading bytes of `data` with `prefix`; data shorter than the prefix never
        /// matches, and an empty prefix always matches.
        /// </summary>
        private static bool StartsWith(byte[] data, byte[] prefix)
        {
            int index;
            if (data.Length < prefix.Length)
            {
                return false;
            }

            for (index = 0; index < prefix.Length; index++)
            {
                if (data[index] != prefix[index])
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Hands the encoded current XML to the base class before `base.ae` runs, then re-reads
        /// `xmlText` from `fq`. `dirty` is not cleared, so a later `ep` call may still rebuild.
        /// </summary>
        public void ae(ipw61s value)
        {
            this.dz(this.q.z(this.ep()));
            base.ae(value);
            this.xmlText = this.q.l(this.fq());
        }

        public void s(ipw61s value)
        {
            ac(value);
        }

        /// <summary>
        /// Creates an item from slots 1, 2 and 3 and inserts it into the list at position 0.
        /// </summary>
        public void jp(ipw61s value1, ipw61s value2, ipw61s value3)
        {
            ipw61d1 item = new ipw61d1();
            item.xu[1].xr = value1;
            item.xu[2].xr = value2;
            item.xu[3].xr = value3;
            items.k(item, 0);
            dirty = true;
        }

        public void @as(ipw61s value)
        {
            jp(value, ipw61s.e(""), ipw61s.e(""));
        }

        /// <summary>
        /// Always adds a new declaration at the end, even if the prefix is already present; `hn` is
        /// the variant that updates an existing prefix.
        /// </summary>
        public void hp(ipw61s prefix, ipw61s uri)
        {
            c8(eh() + 1);
            h9(eh(), prefix);
            ii(eh(), uri);
        }

        /// <summary>
        /// An empty prefix sets the default namespace. A known prefix has its URI updated, with the
        /// 0-based list index converted to the 1-based index that `ii` expects. An unknown prefix
        /// is appended as a new declaration.
        /// </summary>
        public void hn(ipw61s prefix, ipw61s uri)
        {
            if (prefix.s() == 0)
            {
                ii(0, uri);
            }
            else
            {
                int index = 0;
                if ((index = namespacePrefixes.n(prefix)) >= 0)
                {
                    ii(index + 1, uri);
                }
                else
                {
                    c8(eh() + 1);
                    h9(eh(), prefix);
                    ii(eh(), uri);
                }
            }

            dirty = true;
        }

        /// <summary>
        /// Resets the document to its initial state: version index 3 ("2.0"), no items, no
        /// namespaces and cleared sections. Because the last step calls `t`, `dirty` ends up true
        /// even though it is cleared just before, so the next `ep` builds a fresh minimal document.
        /// </summary>
        public void ew()
        {
            xmlText = defaultNamespace = ipw61bp.d;
            version = 3;
            a5(ipw61am.a);
            items.e();
            namespaceUris.e();
            namespacePrefixes.e();
            channel.b();
            image.b();
            textInput.b();
            // The parser is reset and reconfigured here as well, so every load starts with the
            // same parser options.
            parser.e2();
            parser.ch(true);
            parser.ck(true);
            dirty = false;
            db(0);
            t(ipw61s.e("IP*Works! Version 6.0 RSS Component"));
        }

        /// <summary>
        /// Reads the whole file in 4096-byte chunks into `content`, then parses it. An
        /// `IOException` from opening or reading becomes error 305 naming the file.
        /// </summary>
        public void y(ipw61s fileName)
        {
            try
            {
                ew();
                ipw61l reader = new ipw61l(ipw61s.c(fileName));
                ipw61j content = new ipw61j();
                byte[] buffer = new byte[4096];
                int count = 0;
                while ((count = reader.a(buffer)) > 0)
                {
                    content.e(buffer, 0, count);
                }

                reader.w();
                this.LoadBytes(content.ab());
            }
            catch (System.IO.IOException)
            {
                throw new ipw61e5(305, ipw61s.l(ipw61s.l(ipw61s.e("Can't read from file \""), fileName), ipw61s.e("\".")));
            }

        }

        /// <summary>
        /// Writes the current XML, rebuilt first if needed, encoded through `q`; an `IOException`
        /// becomes error 304 naming the file.
        /// </summary>
        public void ao(ipw61s fileName)
        {
            try
            {
                ipw61u writer = new ipw61u(ipw61s.c(fileName));
                writer.l(this.q.z(this.ep()));
                writer.w();
            }
            catch (System.IO.IOException)
            {
                throw new ipw61e5(304, ipw61s.l(ipw61s.l(ipw61s.e("Can't write to file \""), fileName), ipw61s.e("\".")));
            }

        }

        /// <summary>
        /// Maps a section name to its object. Item sections must have the form `item[n]`, with `[`
        /// at position 4 and `]` after at least one digit, and n is 1-based: "item[2]" gives index
        /// 6 for the closing bracket, parses "2" and returns list entry 1.
        /// </summary>
        private ipw61h FindSection(ipw61s name)
        {
            int index;
            if (name.i("channel"))
            {
                return channel;
            }
            else if (name.i("image"))
            {
                return image;
            }
            else if (name.i("textInput"))
            {
                return textInput;
            }
            else if (name.t().StartsWith("item"))
            {
                index = name.j("[") == 4 ? name.j("]") : -1;
                // A missing bracket, a `[` anywhere other than position 4, or empty brackets
                // leaves the index at 5 or below and throws 232.
                if (index > 5)
                {
                    index = int.Parse(name.d(5, index));
                }
                else
                {
                    throw new ipw61dq(232);
                }

                return (ipw61d1)this.items.b(--index);
            }

            throw new ipw61dq(233, ipw61s.l(ipw61s.l(ipw61s.e("Invalid property name ("), name), ipw61s.e(").")));
        }

        /// <summary>
        /// Regenerates `xmlText` from the current state. A blank generator is filled in first,
        /// since `ew` sets a default generator and other code may clear it. For version index 3,
        /// the root reads `&lt;rss version="2.0"` followed by one `xmlns` or `xmlns:prefix`
        /// attribute per declaration that has a non-empty URI.
        /// </summary>
        private void BuildXml()
        {
            ipw61s versionAttribute = version != 0 ? ipw61s.l(ipw61s.l(ipw61s.e(" version=\""), Versions[version]), ipw61s.e("\"")) : ipw61s.e("");
            if (eb().g(""))
            {
                t(ipw61s.e("IP*Works! Version 6.0 RSS Component"));
            }

            var xml = new j2cs.ipw61r("<?xml version=\"1.0\"?>\r\n");
            j2cs.ipw61r namespaces = new j2cs.ipw61r();
            // Loops from 0 to `eh()` inclusive, so index 0 puts the default namespace first,
            // followed by each prefixed declaration.
            for (int index = 0; index <= eh(); index++)
            {
                ipw61s uri = cx(index);
                if (uri.s() > 0)
                {
                    namespaces.i(" xmlns");
                    ipw61s prefix = cz(index);
                    if (prefix.s() > 0 && !(prefix.i("")))
                    {
                        namespaces.i(ipw61s.c(ipw61s.l(ipw61s.e(":"), cz(index))));
                    }

                    namespaces.i("=\"");
                    namespaces.i(ipw61s.c(cx(index)));
                    namespaces.i("\"");
                }
            }

            xml.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.l(ipw61s.e("<rss"), versionAttribute), namespaces.g()), ipw61s.e(">\r\n"))));
            xml.i(ipw61s.c(ipw61s.l(ipw61s.l(ipw61s.e("<channel"), channel.xu[0].f()), ipw61s.e(">\r\n"))));
            // Each section writes its own elements through `bg`, passing the numeric version code,
            // the AllowNonRSS flag and the ValueFormat setting. The output order is channel
            // properties, image, text input, then items in list order.
            xml.i(ipw61s.c(channel.bg(VersionCodes[en()], allowNonRss, xl)));
            xml.i(ipw61s.c(image.bg(VersionCodes[en()], allowNonRss, xl)));
            xml.i(ipw61s.c(textInput.bg(VersionCodes[en()], allowNonRss, xl)));
            for (int itemIndex = 0; itemIndex < ee(); itemIndex++)
            {
                xml.i(ipw61s.c(((ipw61d1)items.b(itemIndex)).bg(VersionCodes[en()], allowNonRss, xl)));
            }

            xml.i("  </channel>\r\n</rss>\r\n");
            xmlText = xml.g();
        }

        /// <summary>
        /// Skips a leading three-byte UTF-8 byte-order mark before decoding, so the mark does not
        /// end up in the parsed text.
        /// </summary>
        private void LoadBytes(byte[] data)
        {
            if (ipw61em.StartsWith(data, Utf8Bom))
            {
                this.LoadText(q.a3(data, Utf8Bom.Length, data.Length - Utf8Bom.Length));
            }
            else
            {
                this.LoadText(q.l(data));
            }

        }

        /// <summary>
        /// Resets everything before parsing and keeps the raw input as `xmlText`. Since
        /// `ParseDocument` finishes with `dirty` false, `ep` returns the original text until
        /// something is changed.
        /// </summary>
        private void LoadText(ipw61s text)
        {
            this.ew();
            parser.v(text);
            xmlText = text;
            ParseDocument();
        }

        /// <summary>
        /// Starts at the root element and clears all sections again. It reads the root's namespace
        /// declarations and version attribute, then visits each child of the root. `image`,
        /// `textInput` and `item` children are read as whole sections; any other child is treated
        /// as the channel container, and its own children are read.
        /// </summary>
        private void ParseDocument()
        {
            parser.x(ipw61s.e("/"));
            this.version = 3;
            a5(ipw61am.a);
            items.e();
            namespaceUris.e();
            namespacePrefixes.e();
            channel.b();
            image.b();
            textInput.b();
            namespaceUris.c(0);
            namespacePrefixes.c(0);
            int attrIndex, prefixIndex;
            // A declaration with an empty prefix becomes the default namespace; a prefix seen
            // again overwrites the earlier URI, so there is one list entry per prefix.
            for (attrIndex = 1; attrIndex <= parser.ew(); attrIndex++)
            {
                if (parser.cu(attrIndex).s() == 0)
                {
                    defaultNamespace = parser.cy(attrIndex);
                }
                else
                {
                    prefixIndex = namespacePrefixes.n(parser.cu(attrIndex));
                    if (prefixIndex < 0)
                    {
                        namespaceUris.q(parser.cy(attrIndex));
                        namespacePrefixes.q(parser.cu(attrIndex));
                    }
                    else
                    {
                        namespaceUris.i(prefixIndex, parser.cy(attrIndex));
                    }
                }
            }

            ipw61s versionText = parser.t(ipw61s.e("version"));
            int versionIndex;
            // The last `Versions` entry equal to the attribute wins; if none matches, the version
            // index stays at 3 from the reset above.
            for (versionIndex = 0; versionIndex < Versions.Length; versionIndex++)
            {
                if (Versions[versionIndex].g(ipw61s.c(versionText)))
                {
                    version = versionIndex;
                }
            }

            ipw61s rootPath = parser.em();
            int childCount = parser.ej();
            int nsIndex, found;
            ipw61h section;
            for (int child = 1; child <= childCount; child++)
            {
                // Each child gets its own copy of the namespace lists. Declarations reported by
                // the parser at this point are merged into the copy only, so items created in this
                // pass see them while the document-level lists stay unchanged.
                var uris = (ipw61o)namespaceUris.Clone();
                var prefixes = (ipw61o)namespacePrefixes.Clone();
                ipw61s childPath, grandchildPath;
                for (nsIndex = 1; nsIndex <= parser.ew(); nsIndex++)
                {
                    found = prefixes.n(parser.cu(nsIndex));
                    if (found < 0)
                    {
                        prefixes.q(parser.cu(nsIndex));
                        uris.q(parser.cy(nsIndex));
                    }
                    else
                    {
                        uris.i(found, parser.cy(nsIndex));
                    }
                }

                // The path selects the child by its 1-based position under the root; child 2 gives
                // `rootPath` + "[2]/".
                parser.x(childPath = ipw61s.e(ipw61s.c(ipw61s.l(rootPath, ipw61s.e("["))) + child + "]/"));
                ipw61s childName = parser.e4();
                if (childName.g("image"))
                {
                    section = image;
                }
                else if (childName.i("textInput"))
                {
                    section = textInput;
                }
                else if (childName.g("item"))
                {
                    // Each `item` child becomes a new entry appended to `items`, created with the
                    // parser's `eh()` value and the merged namespace lists.
                    ipw61d1 item = new ipw61d1(parser.eh(), prefixes, uris);
                    section = item;
                    this.items.q(item);
                }
                else
                {
                    int grandchildCount = parser.ej();
                    int grandchild;
                    for (grandchild = 1; grandchild <= grandchildCount; grandchild++)
                    {
                        parser.x(grandchildPath = ipw61s.e(ipw61s.c(ipw61s.l(childPath, ipw61s.e("["))) + grandchild + "]"));
                        ipw61s grandchildName = parser.e4();
                        int subCount = parser.ej();
                        if (grandchildName.g("image"))
                        {
                            section = image;
                        }
                        else if (grandchildName.g("textInput"))
                        {
                            section = textInput;
                        }
                        else if (grandchildName.g("item"))
                        {
                            ipw61d1 item = new ipw61d1(parser.eh(), prefixes, uris);
                            section = item;
                            this.items.q(item);
                        }
                        else
                        {
                            section = channel;
                        }

                        // A plain channel property is a single element and is read in place;
                        // nested `image`, `textInput` or `item` elements are read as whole
                        // sections, including their children.
                        if ((object)section == (object)channel)
                        {
                            ReadElement(section);
                        }
                        else
                        {
                            this.ReadSection(section, grandchildPath);
                        }
                    }

                    // The channel container's children have already been read above, so the
                    // section read below is skipped.
                    continue;
                }

                this.ReadSection(section, childPath);
            }

            dirty = false;
        }

        /// <summary>
        /// Clears the section first, so anything stored before is replaced. It then reads the
        /// element at the current parser position and each of its children by 1-based position
        /// under `path`.
        /// </summary>
        private void ReadSection(ipw61h section, ipw61s path)
        {
            section.b();
            ReadElement(section);
            for (int count = parser.ej(), index = 1; index <= count; index++)
            {
                parser.x(ipw61s.e(ipw61s.c(ipw61s.l(path, ipw61s.e("/["))) + index + "]"));
                ReadElement(section);
            }

        }

        /// <summary>
        /// Stores the current element's text in the section property of the same name, creating the
        /// property on first sight. Each attribute is stored by its local name, with a `prefix:` in
        /// front when the attribute has a prefix.
        /// </summary>
        private void ReadElement(ipw61h section)
        {
            ipw61s name = parser.e4();
            var property = section.a(name);
            if (property == null)
            {
                property = new ipw61dj(name, 0, 0);
                section.xv.q(property);
            }

            property.xr = parser.en();
            ipw61s attrName;
            for (int attrIndex = 1; attrIndex <= parser.et(); attrIndex++)
            {
                attrName = parser.cz(attrIndex);
                if (attrName.s() > 0)
                {
                    attrName = ipw61s.l(attrName, ipw61s.e(":"));
                }

                attrName = ipw61s.l(attrName, parser.cv(attrIndex));
                property.h(attrName, parser.cw(attrIndex));
            }

        }

        /// <summary>
        /// These overrides pass base-class notifications on to `owner` and drop them when no owner
        /// was set in the constructor.
        /// </summary>
        public override void dc(int code, ipw61s message)
        {
            if (owner != null)
            {
                owner.aj(code, message);
            }
        }

        public override void db(ipw61s value1, int code, ipw61s value2, ipw61s value3)
        {
            if (owner != null)
            {
                owner.aj(value1, code, value2);
            }
        }

        /// <summary>
        /// The base handler always runs first; the owner is notified only when the `f` member of
        /// this object, viewed as an `ipw61b6`, is non-null.
        /// </summary>
        public override void dd(int code, ipw61s message)
        {
            base.dd(code, message);
            if (owner != null && (object)((ipw61b6)this).f != null)
            {
                owner.ak(code, message);
            }
        }

        public override void cq(int code)
        {
            if (owner != null)
            {
                owner.aj();
            }
        }

        public override void cr(int code, long position, byte[] data)
        {
            if (owner != null)
            {
                owner.aj(position, data);
            }
        }

        public override void cs(int code)
        {
            if (owner != null)
            {
                owner.ak();
            }
        }

        public override void ct(ipw61s name, ipw61s value)
        {
            if (owner != null)
            {
                owner.aj(name, value);
            }
        }

        public override void cu(ipw61s value, bool[] flags)
        {
            if (owner != null)
            {
                owner.aj(value, flags);
            }
        }

        public override void cv(ipw61s value1, ipw61s value2, ipw61s value3, ipw61s value4, ipw61s value5, bool flag)
        {
            if (owner != null)
            {
                owner.aj(value1, value2, value3, value4, value5, flag);
            }
        }

        public override void cw(ipw61s value1, int code, ipw61s value2)
        {
            if (owner != null)
            {
                owner.ak(value1, code, value2);
            }
        }
    }
}

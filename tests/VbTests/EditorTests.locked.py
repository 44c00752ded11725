#!/usr/bin/python3
# Made tests/VbTests/EditorTests.locked.pptx (EditorTests.OpenProtectedPptx_AsksForThePasswordUntilItIsRight): a one-slide pptx
# ("Secret plan") with ECMA-376 agile encryption (SHA-512, AES-256) in an OLE compound file, checked with msoffcrypto-tool.
# Usage: python3 EditorTests.locked.py OUT PASSWORD   (needs python3-cryptography; the test used the password "secret")
import sys, os, io, zipfile, struct, hashlib, base64
from cryptography.hazmat.primitives.ciphers import Cipher, algorithms, modes

out, password = sys.argv[1], sys.argv[2]

def pptx():
    rels = '<Relationships xmlns="http://schemas.openxmlformats.org/package/2006/relationships">'
    parts = {
        '[Content_Types].xml': '<Types xmlns="http://schemas.openxmlformats.org/package/2006/content-types"><Default Extension="rels" ContentType="application/vnd.openxmlformats-package.relationships+xml"/><Override PartName="/ppt/presentation.xml" ContentType="application/vnd.openxmlformats-officedocument.presentationml.presentation.main+xml"/><Override PartName="/ppt/slides/slide1.xml" ContentType="application/vnd.openxmlformats-officedocument.presentationml.slide+xml"/></Types>',
        '_rels/.rels': rels + '<Relationship Id="rId1" Type="http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument" Target="ppt/presentation.xml"/></Relationships>',
        'ppt/_rels/presentation.xml.rels': rels + '<Relationship Id="rId2" Type="http://schemas.openxmlformats.org/officeDocument/2006/relationships/slide" Target="slides/slide1.xml"/></Relationships>',
        'ppt/presentation.xml': '<p:presentation xmlns:p="http://schemas.openxmlformats.org/presentationml/2006/main" xmlns:r="http://schemas.openxmlformats.org/officeDocument/2006/relationships"><p:sldIdLst><p:sldId id="256" r:id="rId2"/></p:sldIdLst></p:presentation>',
        'ppt/slides/slide1.xml': '<p:sld xmlns:p="http://schemas.openxmlformats.org/presentationml/2006/main" xmlns:a="http://schemas.openxmlformats.org/drawingml/2006/main"><p:cSld><p:spTree><p:sp><p:nvSpPr><p:cNvPr id="2" name="Title"/><p:cNvSpPr/><p:nvPr><p:ph type="title"/></p:nvPr></p:nvSpPr><p:spPr/><p:txBody><a:p><a:r><a:t>Secret plan</a:t></a:r></a:p></p:txBody></p:sp></p:spTree></p:cSld></p:sld>',
    }
    b = io.BytesIO()
    with zipfile.ZipFile(b, 'w', zipfile.ZIP_DEFLATED) as z:
        for n, x in parts.items():
            z.writestr(n, '<?xml version="1.0" encoding="UTF-8" standalone="yes"?>' + x)
    return b.getvalue()

def aes(key, iv, data):
    e = Cipher(algorithms.AES(key), modes.CBC(iv)).encryptor()
    return e.update(data) + e.finalize()

H = lambda d: hashlib.sha512(d).digest()
spin = 100000
ksalt, psalt, secret, vin = os.urandom(16), os.urandom(16), os.urandom(32), os.urandom(16)
h = H(psalt + password.encode('utf-16-le'))
for i in range(spin):
    h = H(struct.pack('<I', i) + h)
key = lambda block: H(h + block)[:32]
ev_in = aes(key(b'\xfe\xa7\xd2\x76\x3b\x4b\x9e\x79'), psalt, vin)
ev_val = aes(key(b'\xd7\xaa\x0f\x6d\x30\x61\x34\x4e'), psalt, H(vin))
ek = aes(key(b'\x14\x6e\x0b\xe7\xab\xac\xd0\xd6'), psalt, secret)
b64 = lambda d: base64.b64encode(d).decode()
xml = ('<?xml version="1.0" encoding="UTF-8" standalone="yes"?>\r\n<encryption xmlns="http://schemas.microsoft.com/office/2006/encryption" '
       'xmlns:p="http://schemas.microsoft.com/office/2006/keyEncryptor/password">'
       '<keyData saltSize="16" blockSize="16" keyBits="256" hashSize="64" cipherAlgorithm="AES" cipherChaining="ChainingModeCBC" hashAlgorithm="SHA512" saltValue="%s"/>'
       '<dataIntegrity encryptedHmacKey="%s" encryptedHmacValue="%s"/>'
       '<keyEncryptors><keyEncryptor uri="http://schemas.microsoft.com/office/2006/keyEncryptor/password">'
       '<p:encryptedKey spinCount="%d" saltSize="16" blockSize="16" keyBits="256" hashSize="64" cipherAlgorithm="AES" cipherChaining="ChainingModeCBC" hashAlgorithm="SHA512" '
       'saltValue="%s" encryptedVerifierHashInput="%s" encryptedVerifierHashValue="%s" encryptedKeyValue="%s"/>'
       '</keyEncryptor></keyEncryptors></encryption>') % (b64(ksalt), b64(os.urandom(64)), b64(os.urandom(64)), spin, b64(psalt), b64(ev_in), b64(ev_val), b64(ek))
info = struct.pack('<HHI', 4, 4, 0x40) + xml.encode()

plain = pptx()
pkg = struct.pack('<Q', len(plain))
for i in range(0, len(plain), 4096):
    seg = plain[i:i + 4096]
    seg += b'\0' * (-len(seg) % 16)
    pkg += aes(secret, H(ksalt + struct.pack('<I', i // 4096))[:16], seg)

# OLE compound file, version 3: sector 0 FAT, 1 directory, 2 mini FAT, then the mini stream (both streams are
# under 4096 bytes, so they are kept in 64-byte mini sectors).
S, END, FREE, FATSECT = 512, 0xFFFFFFFE, 0xFFFFFFFF, 0xFFFFFFFD
pad = lambda d, n: d + b'\0' * (-len(d) % n)
assert len(info) < 4096 and len(pkg) < 4096
m1, m2 = pad(info, 64), pad(pkg, 64)
n1, n2 = len(m1) // 64, len(m2) // 64
ministream = pad(m1 + m2, S)
nms = len(ministream) // S
assert 3 + nms <= 128 and n1 + n2 <= 128
fat = [FATSECT, END, END] + [4 + i if i < nms - 1 else END for i in range(nms)]
fat += [FREE] * (128 - len(fat))
minifat = [i + 1 if i < n1 - 1 else END for i in range(n1)] + [n1 + i + 1 if i < n2 - 1 else END for i in range(n2)]
minifat += [FREE] * (128 - len(minifat))

def entry(name, typ, child, right, start, size):
    n = (name + '\0').encode('utf-16-le') if name else b''
    return (n.ljust(64, b'\0') + struct.pack('<HBBIII', len(n), typ, 1, FREE, right, child) + b'\0' * 36 +
            struct.pack('<IQ', start, size))
dirs = (entry('Root Entry', 5, 1, FREE, 3, len(m1) + len(m2)) + entry('EncryptionInfo', 2, FREE, 2, 0, len(info)) +
        entry('EncryptedPackage', 2, FREE, FREE, n1, len(pkg)) + entry('', 0, FREE, FREE, 0, 0))
hdr = (bytes.fromhex('D0CF11E0A1B11AE1') + b'\0' * 16 + struct.pack('<HHHHH', 0x3E, 3, 0xFFFE, 9, 6) + b'\0' * 6 +
       struct.pack('<IIIIIIIII', 0, 1, 1, 0, 4096, 2, 1, END, 0) + struct.pack('<I', 0) + struct.pack('<I', FREE) * 108)
data = hdr + struct.pack('<128I', *fat) + dirs + struct.pack('<128I', *minifat) + ministream
open(out, 'wb').write(data)

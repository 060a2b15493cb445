-- The tests' own rows, loaded before `dotnet test` by the README's test command.
USE inventory;
DELETE FROM materials WHERE materialcode = 'TM1';
INSERT INTO materials (materialcode) VALUES ('TM1');
DELETE FROM import_receivefromorder WHERE batch_no IN ('T1', 'T2');
INSERT INTO import_receivefromorder VALUES
('2026-12-01', 'PO-1', 'TINV-1', '2026-12-02', 'T1', 'V01', 'A & B <Co>', 'TM1', 'TM1-EXT', 1234.5, 10, 1),
('2026-12-01', 'PO-1', 'TINV-1', '2026-12-02', 'T1', 'V01', 'A & B <Co>', 'TX9', 'TX9-EXT', 2, 3.456, 2),
('2026-12-01', 'PO-1', 'TINV-1', '2026-12-02', 'T2', 'V01', 'A & B <Co>', 'TM1', 'OTHER-BATCH', 1, 1, 1),
('2026-12-01', 'PO-2', 'TINV-2', '2026-12-02', 'T1', 'V02', 'C', 'TM1', 'TM1-N', 1, 1, 3);

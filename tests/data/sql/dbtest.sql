[insSample]
INSERT INTO ksp_sample (id, name) VALUES (&1, '&2')

[selSample]
SELECT id, name FROM ksp_sample WHERE id >= &1 ORDER BY id
